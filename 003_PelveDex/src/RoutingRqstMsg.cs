/*
 * Wraps a native routing request whose only exposed field is the account, read as a new string
 * from the native buffer on each access. Disposal releases the record through FreeMsg.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class RoutingRqstMsg : BaseMsg
    {
        unsafe private CRoutingRqstMsg* m_pMsg;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public string m_strAcct
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acAcct)); }
        }
        /// <summary>
        /// base.Dispose(b) sits in a finally, so it runs on both paths even when FreeMsg throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions ]
        protected override void Dispose (bool b)
        {
            if( b)                                      // Dispose
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
            else                                        // Finalize
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
        }
    }
}
