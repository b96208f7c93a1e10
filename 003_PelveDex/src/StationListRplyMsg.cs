#pragma warning disable
namespace PelveDex
{
    unsafe public partial class StationListRplyMsg : BaseMsg
    {
        unsafe private CStationListRplyMsg* m_pMsg;
        unsafe private __POSITION* m_pos;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public int GetStationItemCount()
        {
            return m_pMsg->m_nStationCount;
        }
        /// <summary>
        /// Starts the native station iteration and also copies the station's routing chain into
        /// m_listRouting.
        /// </summary>
        unsafe public StationItem GetFirstStationItem()
        {
            __POSITION* pos;
            CStationItem* g;
            StationItem h = new StationItem();
            g = NativeMsg.FirstStationItem (m_pMsg);
            h.m_pItem = g;
            // A null item means no stations; the routing walk is skipped and the list stays empty.
            if (g != null)
            {
                for (pos = g->m_pos; pos != null;)		// walk the list
                {
                    __POSITION* p1;
                    CRoutingItem* h1;
                    // The next pointer is read before the node's data is used, so the walk keeps
                    // its place whatever is done with the current node.
                    p1 = pos;
                    pos = pos->next;
                    // Each node's data is taken as a routing entry; the wrappers point into native
                    // memory and die with this message.
                    h1 = (CRoutingItem*)p1->data;							        // get object
                    RoutingItem h2 = new RoutingItem();
                    h2.m_pItem = h1;
                    h.m_listRouting.Add(h2);
                }
            }
            return h;
        }
        /// <summary>
        /// Continues from the native cursor set by GetFirstStationItem and builds the routing list
        /// the same way.
        /// </summary>
        unsafe public StationItem GetNextStationItem()
        {
            __POSITION* pos;
            CStationItem* g;
            StationItem h = new StationItem();
            g = NativeMsg.NextStationItem (m_pMsg);
            h.m_pItem = g;
            if (g != null)
            {
                for (pos = g->m_pos; pos != null;)		// walk the list
                {
                    __POSITION* p1;
                    CRoutingItem* h1;
                    p1 = pos;
                    pos = pos->next;
                    h1 = (CRoutingItem*)p1->data;							        // get object
                    RoutingItem h2 = new RoutingItem();
                    h2.m_pItem = h1;
                    h.m_listRouting.Add(h2);
                }
            }
            return h;
        }
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions ]
        protected override void Dispose (bool b)
        {
            // Both paths free the native reply, after which every StationItem and RoutingItem
            // taken from it points at freed memory.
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
