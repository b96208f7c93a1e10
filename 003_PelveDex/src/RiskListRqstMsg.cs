/*
 * Wraps a native risk list request, exposing its station and master account text as read-only
 * strings copied from the native buffers on each read, and releasing the record through FreeMsg
 * when disposed or finalized.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class RiskListRqstMsg : BaseMsg
    {
        unsafe private CRiskListRqstMsg* m_pMsg;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public string m_strStation
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acStation)); }
        }
        unsafe public string m_strAcct
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pMsg->m_acMasterAcct)); }
        }
        /// <summary>
        /// The finally makes base.Dispose(b) run whether or not FreeMsg throws, on both the dispose
        /// and finalizer paths.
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
