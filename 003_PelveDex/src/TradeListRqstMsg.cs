/*
 * Wraps a native CTradeListRqstMsg through a raw pointer. Its text fields are exposed as read-only
 * strings, and its flag, type and record fields as get/set properties that read and write the
 * native struct directly. Disposal frees the native message before the base class releases its own
 * state.
 */
using System;

namespace PelveDex
{
    public partial class TradeListRqstMsg : BaseMsg
        {
        /// <summary>
        /// Every property dereferences this pointer with no null check, so it must point to a live
        /// native message whenever a property is used.
        /// </summary>
        private unsafe CTradeListRqstMsg* m_pMsg;

        private void DestroyMsg()
            {
            FreeMsg();
            }

        /// <summary>
        /// Each read builds a fresh managed string from the buffer NativeMsg.GetStringBuffer
        /// returns for the native field, so a returned string does not follow later changes to that
        /// field; the same holds for the other string properties.
        /// </summary>
        public unsafe String m_strStation
            {
            get
                {
                return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_szStation));
                }
            }

        public unsafe String m_strAcct
            {
            get
                {
                return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_szAcct));
                }
            }

        public unsafe String m_strSym
            {
            get
                {
                return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_szSym));
                }
            }

        public unsafe String m_strDate
            {
            get
                {
                return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_szDate));
                }
            }

        public unsafe bool m_bPriorTradingDate
            {
            // MarshalAs U1 marshals the bool as a single byte in both directions.
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
                {
                return m_pMsg->m_bPriorTradingDate;
                }
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            set
                {
                m_pMsg->m_bPriorTradingDate = value;
                }
            }

        /// <summary>
        /// Kept as a raw signed byte rather than a char, so no character conversion happens on read
        /// or write.
        /// </summary>
        public unsafe sbyte m_chRqstType
            {
            get
                {
                return m_pMsg->m_chRqstType;
                }
            set
                {
                m_pMsg->m_chRqstType = value;
                }
            }

        public unsafe int m_nRecordId
            {
            get
                {
                return m_pMsg->m_nRecordId;
                }
            set
                {
                m_pMsg->m_nRecordId = value;
                }
            }

        public unsafe int m_nRecordCnt
            {
            get
                {
                return m_pMsg->m_nRecordCnt;
                }
            set
                {
                m_pMsg->m_nRecordCnt = value;
                }
            }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool b)
            {
            // Both branches free the native message, then pass the disposing flag on; the finally
            // guarantees the base class releases its resources even if freeing throws.
            if (b)
                {
                try
                    {
                    FreeMsg();
                    }
                finally
                    {
                    base.Dispose(true);
                    }
                // Keeps the b == true path from also running the block below, which would free the
                // message and call base.Dispose a second time.
                return;
                }
            try
                {
                FreeMsg();
                }
            finally
                {
                base.Dispose(false);
                }
            }

        }
}
