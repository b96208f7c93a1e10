/*
 * Wraps a native account reply message that holds full account records. GetAcctCount reads the
 * stored count, and GetFirstAcct then GetNextAcct return a new AcctItem over each native entry.
 * Disposal frees the native message.
 */
using System;
using System.Runtime.ExceptionServices;

namespace PelveDex
{
    unsafe public partial class AcctRplyMsg : BaseMsg
    {
        CAcctRplyMsg* m_pMsg;
        __POSITION* m_pos;

        private void DestroyMsg()
        {
            FreeMsg();
        }

        unsafe public Int32 GetAcctCount()
        {
            return m_pMsg->m_nAcctCount;
        }

        unsafe public AcctItem GetFirstAcct()
        {
            AcctItem pItem = new AcctItem();
            pItem.m_pItem = NativeMsg.FirstAcctItem(m_pMsg);
            return pItem;
        }

        /// <summary>
        /// The native call gets only m_pMsg, so the position is tracked there and GetFirstAcct must
        /// come first. The returned wrapper is always a new object, so check isNull on it to spot a
        /// null entry pointer.
        /// </summary>
        unsafe public AcctItem GetNextAcct()
        {
            AcctItem pItem = new AcctItem();
            pItem.m_pItem = NativeMsg.NextAcctItem(m_pMsg);
            return pItem;
        }

        unsafe public string m_strStation
        {
            get
            {
                return new string(NativeMsg.GetStringBuffer(&(m_pMsg->m_szStation)));
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(Boolean b)
        {
            if (b)
            {
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(b);
                }
            }
            else
            {
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(b);
                }
            }
        }
    }
}
