/*
 * Wraps a native message struct reached through a raw pointer, exposing it to managed code. The
 * methods pass that pointer to native routines and turn their results into bool, while the
 * properties read and write the struct's fields in place. Reading a text field copies it into a
 * new managed string, and writing one goes through NativeMsg.SetString. Both Dispose paths end in
 * FreeMsg.
 */
using System;

namespace PelveDex
{
    public partial class BaseMsg : IDisposable
    {
        /// <summary>
        /// Every method and property dereferences this pointer, so it must point at a live struct
        /// before any of them is used.
        /// </summary>
        unsafe public CBaseMsg* m_pMsg;
        protected bool m_bCallDtor;

        public BaseMsg(MsgTypes nMsgType)
        {
            m_bCallDtor = true;
        }

        private void DestroyMsg()
        {
            FreeMsg();
        }

        /// <summary>
        /// The attribute lets this method catch corrupted-state exceptions. Explicit disposal goes
        /// through DestroyMsg, and the other path calls FreeMsg directly, so both reach FreeMsg.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool bDisposing)
        {
            if (bDisposing)
            {
                DestroyMsg();
            }
            else
            {
                FreeMsg();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Tells the runtime not to finalize this object, since Dispose(true) has already run
            // FreeMsg.
            GC.SuppressFinalize(this);
        }

        #region publicly visible functions in the (*m_pMsg)-> variants
        unsafe public bool ElledorDecodeRoutingInfo()
        {
            // Convert.ToBoolean maps a zero result to false and any nonzero result, such as 2, to
            // true.
            return Convert.ToBoolean(CBaseMsgMethods.ElledorDecodeRoutingInfo(m_pMsg));
        }

        unsafe public void ElledorDecodeBase2()
        {
            CBaseMsgMethods.ElledorDecodeBase2(m_pMsg);
        }

        unsafe public bool IsReject()
        {
            return Convert.ToBoolean(CBaseMsgMethods.IsReject(m_pMsg));
        }

        unsafe public bool IsRejectReason(MsgRejectReasonsNet nReason)
        {
            // The cast keeps the underlying number, so both enums must define matching values for
            // each reason.
            return Convert.ToBoolean(CBaseMsgMethods.IsRejectReason(m_pMsg, (MsgRejectReasons)nReason));
        }
        #endregion // publicly visible interface

        #region accessor properties
        unsafe public sbyte m_chEncoding
        {
            get { return m_pMsg->m_chEncoding; }
            set { m_pMsg->m_chEncoding = value; }
        }

        unsafe public int m_nMsgLen
        {
            get { return m_pMsg->m_nMsgLen; }
            set { m_pMsg->m_nMsgLen = value; }
        }

        unsafe public int m_nMsgBodyLen
        {
            get { return m_pMsg->m_nMsgBodyLen; }
            set { m_pMsg->m_nMsgBodyLen = value; }
        }

        unsafe public MsgTypesNet m_nMsgType
        {
            // The cast keeps the underlying number, so MsgTypesNet values must match the native
            // type codes.
            get { return (MsgTypesNet)(m_pMsg->m_nMsgType); }
            set { m_pMsg->m_nMsgType = (int)value; }
        }

        unsafe public int m_nStartOfMsgBody
        {
            get { return m_pMsg->m_nStartOfMsgBody; }
            set { m_pMsg->m_nStartOfMsgBody = value; }
        }

        unsafe public string m_strSourceHostName
        {
            // Reads bytes up to the first zero, so the buffer must be zero-terminated. Each get
            // returns a new string.
            get { return new string(m_pMsg->m_strSourceHostName.m_chBuffer); }
            set { NativeMsg.SetString(&m_pMsg->m_strSourceHostName, value); }
        }

        unsafe public string m_strSourceIp
        {
            get { return new string(m_pMsg->m_strSourceIp.m_chBuffer); }
            set { NativeMsg.SetString(&m_pMsg->m_strSourceIp, value); }
        }

        unsafe public int m_nSourcePort
        {
            get { return m_pMsg->m_nSourcePort; }
            set { m_pMsg->m_nSourcePort = value; }
        }

        unsafe public int m_nSourceThreadId
        {
            // Unchecked casts reinterpret the bits: a native 4294967295 reads as -1, and setting
            // -1 stores 4294967295.
            get { return unchecked((int)m_pMsg->m_nSourceThreadId); }
            set { m_pMsg->m_nSourceThreadId = unchecked((uint)value); }
        }

        unsafe public int m_nDbsNo
        {
            get { return m_pMsg->m_nDbsNo; }
            set { m_pMsg->m_nDbsNo = value; }
        }

        unsafe public string m_pszMsg
        {
            // Read-only. It copies the text the native field points to, up to its first zero byte.
            get { return new string(m_pMsg->m_pszMsg); }
        }

        unsafe public sbyte m_chInstrument
        {
            get { return m_pMsg->m_chInstrument; }
            set { m_pMsg->m_chInstrument = value; }
        }
        #endregion // acessor properties
    }
}
