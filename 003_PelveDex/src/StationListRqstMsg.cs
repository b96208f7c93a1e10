/*
 * Wraps a native station list request that exposes no fields of its own. It only holds the record
 * pointer and releases it through FreeMsg when disposed or finalized.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class StationListRqstMsg : BaseMsg
    {
        unsafe private CStationListRqstMsg* m_pMsg;
        private void DestroyMsg() { FreeMsg(); }
        /// <summary>
        /// base.Dispose(b) sits in a finally, so it runs even if FreeMsg throws.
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
    ;
}
