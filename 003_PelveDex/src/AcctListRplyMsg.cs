/*
 * Wraps a native account-list reply message and walks its entries. GetAcctCount returns the count
 * stored in the message, and GetFirstAcct followed by repeated GetNextAcct calls each return a
 * fresh AcctGroupIdItem pointing at a native entry. Disposal frees the native message.
 */
using System;
using System.Runtime.ExceptionServices;

namespace PelveDex
{
    unsafe public partial class AcctListRplyMsg : BaseMsg
    {
        CAcctListRplyMsg* m_pMsg;
        __POSITION* m_pos;

        private void DestroyMsg()
        {
            FreeMsg();
        }

        unsafe public Int32 GetAcctCount()
        {
            return m_pMsg->m_nAcctCount;
        }

        unsafe public AcctGroupIdItem GetFirstAcct()
        {
            AcctGroupIdItem pItem = new AcctGroupIdItem();
            pItem.m_pItem = NativeMsg.FirstAcctGroupIdItem(m_pMsg);
            return pItem;
        }

        /// <summary>
        /// Only m_pMsg is passed, so the walk position lives on the native side, and GetFirstAcct
        /// must be called before starting. The returned wrapper is never null itself, so test its
        /// isNull instead.
        /// </summary>
        unsafe public AcctGroupIdItem GetNextAcct()
        {
            AcctGroupIdItem pItem = new AcctGroupIdItem();
            pItem.m_pItem = NativeMsg.NextAcctGroupIdItem(m_pMsg);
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
