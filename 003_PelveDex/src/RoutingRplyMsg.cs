/*
 * Wraps a native routing reply for one account and lets callers walk its routing records. The
 * count comes straight from the native field, and GetFirstRouting then GetNextRouting each wrap
 * the pointer NativeMsg returns in a new RoutingItem.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class RoutingRplyMsg : BaseMsg
    {
        unsafe private CRoutingRplyMsg* m_pMsg;
        unsafe private __POSITION* m_pos;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public int GetRoutingCount()
        {
            return m_pMsg->m_nRoutingCount;
        }
        /// <summary>
        /// The wrapper is returned even for a null pointer, so isNull() on it tells whether a
        /// record was found.
        /// </summary>
        unsafe public RoutingItem GetFirstRouting()
        {
            RoutingItem e = new RoutingItem();
            e.m_pItem = NativeMsg.FirstRoutingItem (m_pMsg);
            return e;
        }
        unsafe public RoutingItem GetNextRouting()
        {
            RoutingItem e = new RoutingItem();
            e.m_pItem = NativeMsg.NextRoutingItem (m_pMsg);
            return e;
        }
        unsafe public string m_strAcct
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pMsg->m_acAcct)); }
        }
        /// <summary>
        /// Dispose and finalize both call FreeMsg, with base.Dispose(b) kept in a finally so it
        /// still runs if FreeMsg throws.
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
