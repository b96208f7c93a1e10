using System;
using System.Runtime.InteropServices;
using IntStimath;

namespace PelveDex
{
    /// <summary>
    /// The native half's helpers. The wrappers call them through NativeMsg, ElledorMessage and
    /// the records' own walks; every name leads here: one allocator, one string reader and one
    /// list walk.
    /// </summary>
    public static unsafe class NativeMsg
    {
        /// <summary>
        /// Zeroed unmanaged memory.
        /// </summary>
        public static void* Alloc(int cb)
        {
            byte* p = (byte*)Marshal.AllocHGlobal(cb);
            for (int i = 0; i < cb; i++)
                p[i] = 0;
            return p;
        }

        public static void Free(void* p)
        {
            if (p != null)
                Marshal.FreeHGlobal((IntPtr)p);
        }

        /// <summary>
        /// The characters of an inline char string (CSZ or a fixed sbyte buffer).
        /// </summary>
        public static sbyte* GetStringBuffer(void* p)
        {
            return (sbyte*)p;
        }

        public static void SetString(sbyte* p, int nCapacity, string str)
        {
            int n = Math.Min(str == null ? 0 : str.Length, nCapacity - 1);
            for (int i = 0; i < n; i++)
                p[i] = (sbyte)str[i];
            for (int i = n; i < nCapacity; i++)
                p[i] = 0;
        }

        public static void SetString(CSZ* p, string str)
        {
            SetString(p->m_chBuffer, CSZ.CAPACITY, str);
        }

        public static void SetString(char* p, int nCapacity, string str)
        {
            int n = Math.Min(str == null ? 0 : str.Length, nCapacity - 1);
            for (int i = 0; i < n; i++)
                p[i] = str[i];
            for (int i = n; i < nCapacity; i++)
                p[i] = '\0';
        }

        public static void SetString(CSTRING* p, string str)
        {
            SetString(p->m_strValue._Bx._Buf, CStringBuffer.CAPACITY, str);
        }

        public static CRiskItem* FirstRiskItem(CRiskListRplyMsg* p) { return (CRiskItem*)NativeList.First(&p->m_RiskItems); }
        public static CRiskItem* NextRiskItem(CRiskListRplyMsg* p) { return (CRiskItem*)NativeList.Next(&p->m_RiskItems); }
        public static CRoutingItem* FirstRoutingItem(CRoutingRplyMsg* p) { return (CRoutingItem*)NativeList.First(&p->m_RoutingItems); }
        public static CRoutingItem* NextRoutingItem(CRoutingRplyMsg* p) { return (CRoutingItem*)NativeList.Next(&p->m_RoutingItems); }
        public static CStationItem* FirstStationItem(CStationListRplyMsg* p) { return (CStationItem*)NativeList.First(&p->m_StationItems); }
        public static CStationItem* NextStationItem(CStationListRplyMsg* p) { return (CStationItem*)NativeList.Next(&p->m_StationItems); }
        public static CAcctGroupIdItem* FirstAcctGroupIdItem(CAcctListRplyMsg* p) { return (CAcctGroupIdItem*)NativeList.First(&p->m_AcctGroupIdItems); }
        public static CAcctGroupIdItem* NextAcctGroupIdItem(CAcctListRplyMsg* p) { return (CAcctGroupIdItem*)NativeList.Next(&p->m_AcctGroupIdItems); }
        public static CAcctItem* FirstAcctItem(CAcctRplyMsg* p) { return (CAcctItem*)NativeList.First(&p->m_AcctItems); }
        public static CAcctItem* NextAcctItem(CAcctRplyMsg* p) { return (CAcctItem*)NativeList.Next(&p->m_AcctItems); }
        public static CTradeUpdateItem* FirstTradeUpdateItem(CTradeListRplyMsg* p) { return (CTradeUpdateItem*)NativeList.First(&p->m_TradeUpdateItems); }
        public static CTradeUpdateItem* NextTradeUpdateItem(CTradeListRplyMsg* p) { return (CTradeUpdateItem*)NativeList.Next(&p->m_TradeUpdateItems); }
    }

    /// <summary>
    /// Item lists: nodes in one block with their item, walked from m_pHead through next; the
    /// running walk's position is kept in the list itself.
    /// </summary>
    public static unsafe class NativeList
    {
        public static void* First(CItemList* l)
        {
            l->m_pPos = l->m_pHead;
            return l->m_pPos == null ? null : l->m_pPos->data;
        }

        public static void* Next(CItemList* l)
        {
            if (l->m_pPos != null)
                l->m_pPos = l->m_pPos->next;
            return l->m_pPos == null ? null : l->m_pPos->data;
        }

        /// <summary>
        /// Appends a zeroed item of cbItem bytes and returns it.
        /// </summary>
        public static void* Add(CItemList* l, int cbItem)
        {
            __POSITION* pNode = (__POSITION*)NativeMsg.Alloc(sizeof(__POSITION) + cbItem);
            pNode->data = pNode + 1;
            if (l->m_pTail == null)
                l->m_pHead = pNode;
            else
                l->m_pTail->next = pNode;
            l->m_pTail = pNode;
            l->m_nCount++;
            return pNode->data;
        }
    }

    /// <summary>
    /// The header-level calls BaseMsg makes on its record.
    /// </summary>
    public static unsafe class CBaseMsgMethods
    {
        public static int ElledorDecodeRoutingInfo(CBaseMsg* p) { return WireCodec.DecodeRoutingInfo(p) ? 1 : 0; }
        public static void ElledorDecodeBase2(CBaseMsg* p) { WireCodec.DecodeRoutingInfo(p); }
        public static int IsReject(CBaseMsg* p) { return p->m_bReject; }
        public static int IsRejectReason(CBaseMsg* p, MsgRejectReasons nReason)
        {
            return (p->m_bReject != 0 && p->m_nRejectReason == (int)nReason) ? 1 : 0;
        }
    }
}

namespace IntImath
{
    using PelveDex;
    using IntStimath;

    /// <summary>
    /// Flags of BaseMsg.m_usFlag and the allocator the wrappers of IntImath use.
    /// </summary>
    public static unsafe class ElledorMessage
    {
        /// <summary>The wrapper borrows its record and never frees it.</summary>
        public static readonly ushort FLAG_NO_DELETE = 0x0001;
        /// <summary>The record came from ElledorMessage.malloc and goes back through ElledorMessage.free.</summary>
        public static readonly ushort FLAG_INIT_FOR_NATIVE = 0x0002;
        /// <summary>Detach copies into ElledorMessage.malloc memory.</summary>
        public static readonly ushort FLAG_NATIVE_MEMORY = 0x0004;

        public static void* malloc(int cb) { return NativeMsg.Alloc(cb); }
        public static void free(void* p) { NativeMsg.Free(p); }
        public static COrderUpdateItem* GetFirstOrderUpdateItem(COrderListRplyMsg* p) { return (COrderUpdateItem*)NativeList.First(&p->m_OrderUpdateItems); }
        public static COrderUpdateItem* GetNextOrderUpdateItem(COrderListRplyMsg* p) { return (COrderUpdateItem*)NativeList.Next(&p->m_OrderUpdateItems); }
    }
}
