/*
 * Wraps a native station list reply and walks its stations. Each GetFirstStationItem or
 * GetNextStationItem call wraps the station pointer NativeMsg returns. It then follows that
 * station's linked list of position nodes, wrapping each node's data as a RoutingItem, so the
 * station arrives with its routing list already built.
 */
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
        /// When the native call gives null, the returned StationItem has a null pointer and an
        /// empty routing list.
        /// </summary>
        unsafe public StationItem GetFirstStationItem()
        {
            __POSITION* pos;
            CStationItem* pItem;
            StationItem item = new StationItem();
            pItem = NativeMsg.FirstStationItem (m_pMsg);
            item.m_pItem = pItem;
            if (pItem != null)
            {
                // pos advances before the node is used, so the loop ends after the node whose next
                // is null. A station with two routing nodes yields m_listRouting.Count == 2, in
                // list order.
                for (pos = pItem->m_pos; pos != null;)		// walk the list
                {
                    __POSITION* pNode;
                    CRoutingItem* pRoutingItem;
                    pNode = pos;
                    pos = pos->next;
                    // The node's data is cast to a routing record pointer, and the RoutingItem
                    // keeps that pointer, not a copy.
                    pRoutingItem = (CRoutingItem*)pNode->data;							        // get object
                    RoutingItem routingItem = new RoutingItem();
                    routingItem.m_pItem = pRoutingItem;
                    item.m_listRouting.Add(routingItem);
                }
            }
            return item;
        }
        /// <summary>
        /// Same walk as GetFirstStationItem, applied to the station that NativeMsg gives as next.
        /// </summary>
        unsafe public StationItem GetNextStationItem()
        {
            __POSITION* pos;
            CStationItem* pItem;
            StationItem item = new StationItem();
            pItem = NativeMsg.NextStationItem (m_pMsg);
            item.m_pItem = pItem;
            if (pItem != null)
            {
                for (pos = pItem->m_pos; pos != null;)		// walk the list
                {
                    __POSITION* pNode;
                    CRoutingItem* pRoutingItem;
                    pNode = pos;
                    pos = pos->next;
                    pRoutingItem = (CRoutingItem*)pNode->data;							        // get object
                    RoutingItem routingItem = new RoutingItem();
                    routingItem.m_pItem = pRoutingItem;
                    item.m_listRouting.Add(routingItem);
                }
            }
            return item;
        }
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
