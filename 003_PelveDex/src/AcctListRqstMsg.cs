/*
 * Wraps a native account-list request message. The station getter copies native text into a new
 * string on each read, and disposal frees the native message.
 */
using System;
using System.Runtime.ExceptionServices;

namespace PelveDex
{
    unsafe public partial class AcctListRqstMsg : BaseMsg
    {
        CAcctListRqstMsg* m_pMsg;

        private void DestroyMsg()
        {
            FreeMsg();
        }

        unsafe public string m_strStation
        {
            get
            {
                return new string(NativeMsg.GetStringBuffer(&(m_pMsg->m_szStation)));
            }
        }

        /// <summary>
        /// The finally makes base.Dispose run even if FreeMsg throws, and the same steps run
        /// whether b is true or false.
        /// </summary>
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
