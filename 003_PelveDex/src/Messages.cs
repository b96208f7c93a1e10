/*
 * Pairs each message wrapper with a fixed-layout native record. NewMsg allocates a zeroed record
 * and stamps its type for sending. TakeMsg moves a received header and text into a record of the
 * right layout, which ElledorDecode can then fill. Each derived wrapper keeps its own typed m_pMsg
 * beside the base class's CBaseMsg pointer, and its Detach reloads the typed one after the base
 * may have moved to a copy. Encoding runs OnEncoding first and decoding runs OnDecoded last; these
 * overrides use ManagedLists to move margin tiers, names, routing items and two quote entitlements
 * between managed members and the record.
 */
using System.Collections.Generic;
using IntStimath;

// The other halves of the message wrappers: a new message to send (new XxxMsg()), a received
// one taken over (new XxxMsg(ref BaseMsg)), Detach following the record to its copy, and what a
// wrapper keeps outside its record.
namespace PelveDex
{
    public partial class IdentifyMsg
    {
        /// <summary>
        /// NewMsg frees whatever record the wrapper held, allocates a zeroed CIdentifyMsg and
        /// stamps typeIdentifyMsg into its header; the typed pointer and base.m_pMsg then name the
        /// same block.
        /// </summary>
        public unsafe IdentifyMsg() : base(MsgTypes.typeIdentifyMsg) { m_pMsg = NewMsg<CIdentifyMsg>(MsgTypes.typeIdentifyMsg); }
        /// <summary>
        /// TakeMsg copies the received header, text pointer included, into a new CIdentifyMsg and
        /// frees the old header block. The caller's msg is left on the new record with
        /// FLAG_NO_DELETE, so only this wrapper frees it. Call ElledorDecode next to fill the
        /// fields.
        /// </summary>
        public unsafe IdentifyMsg(ref BaseMsg msg) : base(MsgTypes.typeIdentifyMsg) { m_pMsg = TakeMsg<CIdentifyMsg>(msg); }
        /// <summary>
        /// For a borrowed record, base.Detach copies it and moves base.m_pMsg to the copy, and the
        /// reload keeps this typed pointer on the copy. An owned record stays where it is, so the
        /// reload changes nothing.
        /// </summary>
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CIdentifyMsg*)base.m_pMsg; }
    }

    public partial class LogoutMsg
    {
        /// <summary>
        /// Same pattern on a CLogoutMsg record; the received form leaves the caller's BaseMsg
        /// borrowing the record this wrapper owns.
        /// </summary>
        public unsafe LogoutMsg() : base(MsgTypes.typeLogoutMsg) { m_pMsg = NewMsg<CLogoutMsg>(MsgTypes.typeLogoutMsg); }
        public unsafe LogoutMsg(ref BaseMsg msg) : base(MsgTypes.typeLogoutMsg) { m_pMsg = TakeMsg<CLogoutMsg>(msg); }
    }

    public partial class GeneralMsg
    {
        public unsafe GeneralMsg() : base(MsgTypes.typeGeneralMsg) { m_pMsg = NewMsg<CGeneralMsg>(MsgTypes.typeGeneralMsg); }
        /// <summary>
        /// The received text pointer moves with the header, so the caller's msg no longer owns the
        /// text either.
        /// </summary>
        public unsafe GeneralMsg(ref BaseMsg msg) : base(MsgTypes.typeGeneralMsg) { m_pMsg = TakeMsg<CGeneralMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CGeneralMsg*)base.m_pMsg; }
    }

    public partial class QuoteRqstMsg
    {
        public unsafe QuoteRqstMsg() : base(MsgTypes.typeQuoteRqstMsg) { m_pMsg = NewMsg<CQuoteRqstMsg>(MsgTypes.typeQuoteRqstMsg); }
        public unsafe QuoteRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeQuoteRqstMsg) { m_pMsg = TakeMsg<CQuoteRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CQuoteRqstMsg*)base.m_pMsg; }

        /// <summary>
        /// Adds a symbol to the request; the exchange's first character is kept.
        /// </summary>
        public unsafe void AddSym(string strSym, string strExch)
        {
            // Add grows m_Syms by one item of sizeof(CQuoteSymItem) and returns it. Each call
            // appends, so a symbol added twice is requested twice.
            CQuoteSymItem* pItem = (CQuoteSymItem*)NativeList.Add(&m_pMsg->m_Syms, sizeof(CQuoteSymItem));
            // SetString gets the field's size of 64 with the symbol.
            NativeMsg.SetString(pItem->m_strSym, 64, strSym);
            // An exchange "AB" stores 'A'; a null or empty exchange stores 0.
            pItem->m_chExch = string.IsNullOrEmpty(strExch) ? (sbyte)0 : (sbyte)strExch[0];
        }
    }

    public partial class QuoteRplyMsg
    {
        public unsafe QuoteRplyMsg() : base(MsgTypes.typeQuoteRplyMsg) { m_pMsg = NewMsg<CQuoteRplyMsg>(MsgTypes.typeQuoteRplyMsg); }
        public unsafe QuoteRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeQuoteRplyMsg) { m_pMsg = TakeMsg<CQuoteRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CQuoteRplyMsg*)base.m_pMsg; }
    }

    public partial class QuoteMsg
    {
        public unsafe QuoteMsg() : base(MsgTypes.typeQuoteMsg) { m_pMsg = NewMsg<CQuoteMsg>(MsgTypes.typeQuoteMsg); }
        public unsafe QuoteMsg(ref BaseMsg msg) : base(MsgTypes.typeQuoteMsg) { m_pMsg = TakeMsg<CQuoteMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CQuoteMsg*)base.m_pMsg; }
    }

    public partial class ChartRqstMsg
    {
        /// <summary>
        /// A new request starts zeroed; symbol, exchange, times, granularity, interval and item
        /// count are set on it before ElledorEncode.
        /// </summary>
        public unsafe ChartRqstMsg() : base(MsgTypes.typeChartRqstMsg) { m_pMsg = NewMsg<CChartRqstMsg>(MsgTypes.typeChartRqstMsg); }
        public unsafe ChartRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeChartRqstMsg) { m_pMsg = TakeMsg<CChartRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CChartRqstMsg*)base.m_pMsg; }
    }

    public partial class ChartRplyMsg
    {
        public unsafe ChartRplyMsg() : base(MsgTypes.typeChartRplyMsg) { m_pMsg = NewMsg<CChartRplyMsg>(MsgTypes.typeChartRplyMsg); }
        /// <summary>
        /// ElledorDecode after this fills the chart items that GetFirstChartItem and
        /// GetNextChartItem walk.
        /// </summary>
        public unsafe ChartRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeChartRplyMsg) { m_pMsg = TakeMsg<CChartRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CChartRplyMsg*)base.m_pMsg; }
    }

    public partial class StationConfigMsg
    {
        public unsafe StationConfigMsg() : base(MsgTypes.typeStationConfigMsg) { m_pMsg = NewMsg<CStationConfigMsg>(MsgTypes.typeStationConfigMsg); }
        public unsafe StationConfigMsg(ref BaseMsg msg) : base(MsgTypes.typeStationConfigMsg) { m_pMsg = TakeMsg<CStationConfigMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CStationConfigMsg*)base.m_pMsg; }

        protected override unsafe void OnEncoding()
        {
            // The record has two entitlement slots: null gives 0,0, {7} gives 7,0, and items past
            // the second are not sent.
            for (int i = 0; i < 2; i++)
                m_pMsg->m_QuoteEntitlements[i] = _quoteEntitlements != null && i < _quoteEntitlements.Length ? _quoteEntitlements[i] : 0;
        }

        protected override unsafe void OnDecoded()
        {
            // Decoding always makes a fresh two-element array, replacing whatever the caller had
            // assigned.
            _quoteEntitlements = new int[] { m_pMsg->m_QuoteEntitlements[0], m_pMsg->m_QuoteEntitlements[1] };
        }
    }

    public partial class AcctUpdateMsg
    {
        /// <summary>
        /// The layout is CAcctMaintRqstMsg while the header carries typeAcctUpdateMsg, so the type
        /// and layout names differ here.
        /// </summary>
        public unsafe AcctUpdateMsg() : base(MsgTypes.typeAcctUpdateMsg) { m_pMsg = NewMsg<CAcctMaintRqstMsg>(MsgTypes.typeAcctUpdateMsg); }
        public unsafe AcctUpdateMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctUpdateMsg) { m_pMsg = TakeMsg<CAcctMaintRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctMaintRqstMsg*)base.m_pMsg; }

        /// <summary>
        /// ToRecord frees the old tier list first, so encoding twice does not double the tiers; a
        /// null list sends none.
        /// </summary>
        protected override unsafe void OnEncoding() { ManagedLists.ToRecord(m_listMarginTier, &m_pMsg->m_MarginTiers); }
        /// <summary>
        /// Decoding yields new managed copies; later edits to them reach the record only at the
        /// next encode.
        /// </summary>
        protected override unsafe void OnDecoded() { m_listMarginTier = ManagedLists.MarginTiers(&m_pMsg->m_MarginTiers); }
    }

    public partial class LoginMsg
    {
        /// <summary>
        /// The record a LoginMsg holds here always comes from a received message, taken over like
        /// the others.
        /// </summary>
        public unsafe LoginMsg(ref BaseMsg msg) : base(MsgTypes.typeLoginMsg) { m_pMsg = TakeMsg<CLoginMsg>(msg); }
    }

    public partial class PingMsg
    {
        public unsafe PingMsg() : base(MsgTypes.typePingMsg) { m_pMsg = NewMsg<CPingMsg>(MsgTypes.typePingMsg); }
        /// <summary>
        /// A received ping's text and header move into a CPingMsg record as in the other received
        /// forms.
        /// </summary>
        public unsafe PingMsg(ref BaseMsg msg) : base(MsgTypes.typePingMsg) { m_pMsg = TakeMsg<CPingMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CPingMsg*)base.m_pMsg; }
    }

    public partial class AcctListRqstMsg
    {
        public unsafe AcctListRqstMsg() : base(MsgTypes.typeAcctListRqstMsg) { m_pMsg = NewMsg<CAcctListRqstMsg>(MsgTypes.typeAcctListRqstMsg); }
        /// <summary>
        /// The caller's BaseMsg keeps pointing at this record but must not free it, since its flag
        /// now says borrowed.
        /// </summary>
        public unsafe AcctListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctListRqstMsg) { m_pMsg = TakeMsg<CAcctListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctListRqstMsg*)base.m_pMsg; }
    }

    public partial class AcctListRplyMsg
    {
        public unsafe AcctListRplyMsg() : base(MsgTypes.typeAcctListRplyMsg) { m_pMsg = NewMsg<CAcctListRplyMsg>(MsgTypes.typeAcctListRplyMsg); }
        public unsafe AcctListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctListRplyMsg) { m_pMsg = TakeMsg<CAcctListRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctListRplyMsg*)base.m_pMsg; }
    }

    public partial class AcctRqstMsg
    {
        public unsafe AcctRqstMsg() : base(MsgTypes.typeAcctRqstMsg) { m_pMsg = NewMsg<CAcctRqstMsg>(MsgTypes.typeAcctRqstMsg); }
        /// <summary>
        /// The new record's size is sizeof(CAcctRqstMsg), which must be at least the CBaseMsg
        /// header TakeMsg copies in, since each record starts with that header.
        /// </summary>
        public unsafe AcctRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctRqstMsg) { m_pMsg = TakeMsg<CAcctRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctRqstMsg*)base.m_pMsg; }
    }

    public partial class AcctRplyMsg
    {
        public unsafe AcctRplyMsg() : base(MsgTypes.typeAcctRplyMsg) { m_pMsg = NewMsg<CAcctRplyMsg>(MsgTypes.typeAcctRplyMsg); }
        public unsafe AcctRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctRplyMsg) { m_pMsg = TakeMsg<CAcctRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctRplyMsg*)base.m_pMsg; }
    }

    public partial class PositionRqstMsg
    {
        public unsafe PositionRqstMsg() : base(MsgTypes.typePositionRqstMsg) { m_pMsg = NewMsg<CPositionRqstMsg>(MsgTypes.typePositionRqstMsg); }
        public unsafe PositionRqstMsg(ref BaseMsg msg) : base(MsgTypes.typePositionRqstMsg) { m_pMsg = TakeMsg<CPositionRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CPositionRqstMsg*)base.m_pMsg; }
    }

    public partial class PositionRplyMsg
    {
        public unsafe PositionRplyMsg() : base(MsgTypes.typePositionRplyMsg) { m_pMsg = NewMsg<CPositionRplyMsg>(MsgTypes.typePositionRplyMsg); }
        public unsafe PositionRplyMsg(ref BaseMsg msg) : base(MsgTypes.typePositionRplyMsg) { m_pMsg = TakeMsg<CPositionRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CPositionRplyMsg*)base.m_pMsg; }
    }

    public partial class PositionMsg
    {
        public unsafe PositionMsg() : base(MsgTypes.typePositionMsg) { m_pMsg = NewMsg<CPositionMsg>(MsgTypes.typePositionMsg); }
        public unsafe PositionMsg(ref BaseMsg msg) : base(MsgTypes.typePositionMsg) { m_pMsg = TakeMsg<CPositionMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CPositionMsg*)base.m_pMsg; }
    }

    public partial class OrderListRqstMsg
    {
        /// <summary>
        /// A request built here has only its type set until the caller fills its fields.
        /// </summary>
        public unsafe OrderListRqstMsg() : base(MsgTypes.typeOrderListRqstMsg) { m_pMsg = NewMsg<COrderListRqstMsg>(MsgTypes.typeOrderListRqstMsg); }
        public unsafe OrderListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeOrderListRqstMsg) { m_pMsg = TakeMsg<COrderListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (COrderListRqstMsg*)base.m_pMsg; }
    }

    public partial class OrderListRplyMsg
    {
        public unsafe OrderListRplyMsg() : base(MsgTypes.typeOrderListRplyMsg) { m_pMsg = NewMsg<COrderListRplyMsg>(MsgTypes.typeOrderListRplyMsg); }
        /// <summary>
        /// The received text still sits in the record, so ElledorDecode can read it after the
        /// takeover.
        /// </summary>
        public unsafe OrderListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeOrderListRplyMsg) { m_pMsg = TakeMsg<COrderListRplyMsg>(msg); }
    }

    public partial class TradeListRqstMsg
    {
        public unsafe TradeListRqstMsg() : base(MsgTypes.typeTradeListRqstMsg) { m_pMsg = NewMsg<CTradeListRqstMsg>(MsgTypes.typeTradeListRqstMsg); }
        public unsafe TradeListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeTradeListRqstMsg) { m_pMsg = TakeMsg<CTradeListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CTradeListRqstMsg*)base.m_pMsg; }
    }

    public partial class TradeListRplyMsg
    {
        public unsafe TradeListRplyMsg() : base(MsgTypes.typeTradeListRplyMsg) { m_pMsg = NewMsg<CTradeListRplyMsg>(MsgTypes.typeTradeListRplyMsg); }
        public unsafe TradeListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeTradeListRplyMsg) { m_pMsg = TakeMsg<CTradeListRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CTradeListRplyMsg*)base.m_pMsg; }
    }

    public partial class StationListRqstMsg
    {
        public unsafe StationListRqstMsg() : base(MsgTypes.typeStationListRqstMsg) { m_pMsg = NewMsg<CStationListRqstMsg>(MsgTypes.typeStationListRqstMsg); }
        public unsafe StationListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeStationListRqstMsg) { m_pMsg = TakeMsg<CStationListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CStationListRqstMsg*)base.m_pMsg; }
    }

    public partial class StationListRplyMsg
    {
        public unsafe StationListRplyMsg() : base(MsgTypes.typeStationListRplyMsg) { m_pMsg = NewMsg<CStationListRplyMsg>(MsgTypes.typeStationListRplyMsg); }
        public unsafe StationListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeStationListRplyMsg) { m_pMsg = TakeMsg<CStationListRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CStationListRplyMsg*)base.m_pMsg; }
    }

    public partial class StationUpdateMsg
    {
        /// <summary>
        /// The layout is CStationMaintRqstMsg under typeStationUpdateMsg, as with AcctUpdateMsg's
        /// maintenance record.
        /// </summary>
        public unsafe StationUpdateMsg() : base(MsgTypes.typeStationUpdateMsg) { m_pMsg = NewMsg<CStationMaintRqstMsg>(MsgTypes.typeStationUpdateMsg); }
        public unsafe StationUpdateMsg(ref BaseMsg msg) : base(MsgTypes.typeStationUpdateMsg) { m_pMsg = TakeMsg<CStationMaintRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CStationMaintRqstMsg*)base.m_pMsg; }

        protected override unsafe void OnEncoding()
        {
            // Entitlements follow StationConfigMsg's rule: two slots, with missing ones sent as 0.
            for (int i = 0; i < 2; i++)
                m_pMsg->m_QuoteEntitlements[i] = _quoteEntitlements != null && i < _quoteEntitlements.Length ? _quoteEntitlements[i] : 0;
            // The account, station and comm name lists are each freed and rebuilt from their
            // managed lists, and a null list leaves an empty one.
            ManagedLists.ToRecord(m_listAcct, &m_pMsg->m_AcctNames);
            ManagedLists.ToRecord(m_listStation, &m_pMsg->m_StationNames);
            ManagedLists.ToRecord(m_listComm, &m_pMsg->m_CommNames);
            // the routing items may point into the record's own list: copied before it is freed,
            // and m_listRouting then points at the copies
            CItemList routing = default(CItemList);
            // A null m_listRouting sends no routing items.
            foreach (RoutingItem ri in m_listRouting ?? new List<RoutingItem>())
                *(CRoutingItem*)NativeList.Add(&routing, sizeof(CRoutingItem)) = *ri.m_pItem;
            // FreeList gets the item type, so each old item's contents are released along with the
            // list.
            WireCodec.FreeList(&m_pMsg->m_RoutingItems, typeof(CRoutingItem));
            m_pMsg->m_RoutingItems = routing;
            // The rebuilt wrappers point into the new list, which the record now owns.
            m_listRouting = ManagedLists.Routing(&m_pMsg->m_RoutingItems);
        }

        protected override unsafe void OnDecoded()
        {
            // Every managed list is rebuilt from the record, replacing what the caller held before
            // decoding.
            _quoteEntitlements = new int[] { m_pMsg->m_QuoteEntitlements[0], m_pMsg->m_QuoteEntitlements[1] };
            m_listAcct = ManagedLists.Names(&m_pMsg->m_AcctNames);
            m_listStation = ManagedLists.Names(&m_pMsg->m_StationNames);
            m_listComm = ManagedLists.Names(&m_pMsg->m_CommNames);
            // Routing wrappers point into the record's own list rather than copying it, unlike the
            // name lists.
            m_listRouting = ManagedLists.Routing(&m_pMsg->m_RoutingItems);
        }
    }

    public partial class RiskListRqstMsg
    {
        public unsafe RiskListRqstMsg() : base(MsgTypes.typeRiskListRqstMsg) { m_pMsg = NewMsg<CRiskListRqstMsg>(MsgTypes.typeRiskListRqstMsg); }
        public unsafe RiskListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeRiskListRqstMsg) { m_pMsg = TakeMsg<CRiskListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CRiskListRqstMsg*)base.m_pMsg; }
    }

    public partial class RiskListRplyMsg
    {
        public unsafe RiskListRplyMsg() : base(MsgTypes.typeRiskListRplyMsg) { m_pMsg = NewMsg<CRiskListRplyMsg>(MsgTypes.typeRiskListRplyMsg); }
        public unsafe RiskListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeRiskListRplyMsg) { m_pMsg = TakeMsg<CRiskListRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CRiskListRplyMsg*)base.m_pMsg; }
    }

    public partial class RoutingRqstMsg
    {
        public unsafe RoutingRqstMsg() : base(MsgTypes.typeRoutingRqstMsg) { m_pMsg = NewMsg<CRoutingRqstMsg>(MsgTypes.typeRoutingRqstMsg); }
        /// <summary>
        /// The layout is CRoutingRqstMsg, distinct from the CRoutingItem entries StationUpdateMsg
        /// carries.
        /// </summary>
        public unsafe RoutingRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeRoutingRqstMsg) { m_pMsg = TakeMsg<CRoutingRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CRoutingRqstMsg*)base.m_pMsg; }
    }

    public partial class RoutingRplyMsg
    {
        public unsafe RoutingRplyMsg() : base(MsgTypes.typeRoutingRplyMsg) { m_pMsg = NewMsg<CRoutingRplyMsg>(MsgTypes.typeRoutingRplyMsg); }
        public unsafe RoutingRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeRoutingRplyMsg) { m_pMsg = TakeMsg<CRoutingRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CRoutingRplyMsg*)base.m_pMsg; }
    }

    public partial class DestListRqstMsg
    {
        public unsafe DestListRqstMsg() : base(MsgTypes.typeDestListRqstMsg) { m_pMsg = NewMsg<CDestListRqstMsg>(MsgTypes.typeDestListRqstMsg); }
        public unsafe DestListRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeDestListRqstMsg) { m_pMsg = TakeMsg<CDestListRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CDestListRqstMsg*)base.m_pMsg; }
    }

    public partial class DestListRplyMsg
    {
        public unsafe DestListRplyMsg() : base(MsgTypes.typeDestListRplyMsg) { m_pMsg = NewMsg<CDestListRplyMsg>(MsgTypes.typeDestListRplyMsg); }
        public unsafe DestListRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeDestListRplyMsg) { m_pMsg = TakeMsg<CDestListRplyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CDestListRplyMsg*)base.m_pMsg; }
    }

    public partial class MarginTierRqstMsg
    {
        public unsafe MarginTierRqstMsg() : base(MsgTypes.typeMarginTierRqstMsg) { m_pMsg = NewMsg<CMarginTierRqstMsg>(MsgTypes.typeMarginTierRqstMsg); }
        /// <summary>
        /// Creating and receiving work as for the other requests, on a CMarginTierRqstMsg record.
        /// </summary>
        public unsafe MarginTierRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeMarginTierRqstMsg) { m_pMsg = TakeMsg<CMarginTierRqstMsg>(msg); }
    }

    public partial class MarginTierRplyMsg
    {
        public unsafe MarginTierRplyMsg() : base(MsgTypes.typeMarginTierRplyMsg) { m_pMsg = NewMsg<CMarginTierRplyMsg>(MsgTypes.typeMarginTierRplyMsg); }
        public unsafe MarginTierRplyMsg(ref BaseMsg msg) : base(MsgTypes.typeMarginTierRplyMsg) { m_pMsg = TakeMsg<CMarginTierRplyMsg>(msg); }
        /// <summary>
        /// Same tier handling as AcctUpdateMsg, on CMarginTierRplyMsg's list.
        /// </summary>
        protected override unsafe void OnEncoding() { ManagedLists.ToRecord(m_listMarginTier, &m_pMsg->m_MarginTiers); }
        protected override unsafe void OnDecoded() { m_listMarginTier = ManagedLists.MarginTiers(&m_pMsg->m_MarginTiers); }
    }

    /// <summary>
    /// What the wrappers keep outside their records (margin tiers, names, routing items), to and
    /// from the records' lists.
    /// </summary>
    static unsafe class ManagedLists
    {
        /// <summary>
        /// Rebuilds a record's tier list from scratch: the old items are freed, then one item is
        /// appended per managed tier in list order. Each field is copied across, and the account
        /// text is written with SetString.
        /// </summary>
        public static void ToRecord(List<MarginTierItem> list, CItemList* pList)
        {
            WireCodec.FreeList(pList, typeof(CMarginTierItem));
            foreach (MarginTierItem mt in list ?? new List<MarginTierItem>())
            {
                CMarginTierItem* p = (CMarginTierItem*)NativeList.Add(pList, sizeof(CMarginTierItem));
                p->m_chInstrument = mt.m_chInstrument;
                NativeMsg.SetString(&p->m_szAcct, mt.m_strAcct);
                p->m_chSide = mt.m_chSide;
                p->m_fFloorPrice = mt.m_fFloorPrice;
                p->m_chType1 = mt.m_chType1;
                p->m_fValue1 = mt.m_fValue1;
                p->m_chType2 = mt.m_chType2;
                p->m_fValue2 = mt.m_fValue2;
            }
        }

        public static List<MarginTierItem> MarginTiers(CItemList* pList)
        {
            // Walks the tiers with First and Next until Next returns null; an empty list gives an
            // empty result.
            List<MarginTierItem> list = new List<MarginTierItem>();
            for (CMarginTierItem* p = (CMarginTierItem*)NativeList.First(pList); p != null; p = (CMarginTierItem*)NativeList.Next(pList))
            {
                // The account text is copied into a new string, so the result shares nothing with
                // the record.
                list.Add(new MarginTierItem
                {
                    m_chInstrument = p->m_chInstrument,
                    m_strAcct = new string(NativeMsg.GetStringBuffer(&p->m_szAcct)),
                    m_chSide = p->m_chSide,
                    m_fFloorPrice = p->m_fFloorPrice,
                    m_chType1 = p->m_chType1,
                    m_fValue1 = p->m_fValue1,
                    m_chType2 = p->m_chType2,
                    m_fValue2 = p->m_fValue2,
                });
            }
            return list;
        }

        /// <summary>
        /// The same free-then-append rule for names: ["A","B"] gives a two-item list in that order.
        /// </summary>
        public static void ToRecord(List<string> list, CItemList* pList)
        {
            WireCodec.FreeList(pList, typeof(CNameItem));
            foreach (string str in list ?? new List<string>())
                NativeMsg.SetString(&((CNameItem*)NativeList.Add(pList, sizeof(CNameItem)))->m_szName, str);
        }

        public static List<string> Names(CItemList* pList)
        {
            List<string> list = new List<string>();
            // Each name is copied out with new string, so the result outlives the record.
            for (CNameItem* p = (CNameItem*)NativeList.First(pList); p != null; p = (CNameItem*)NativeList.Next(pList))
                list.Add(new string(p->m_szName.m_chBuffer));
            return list;
        }

        /// <summary>
        /// Wrappers over the routing items of a list; they live as long as its record.
        /// </summary>
        public static List<RoutingItem> Routing(CItemList* pList)
        {
            // Unlike the other readers, this one follows m_pHead and next itself. A list of three
            // nodes yields three wrappers over those nodes' data, in list order, with no item
            // copied.
            List<RoutingItem> list = new List<RoutingItem>();
            for (__POSITION* pos = pList->m_pHead; pos != null; pos = pos->next)
                list.Add(new RoutingItem { m_pItem = (CRoutingItem*)pos->data });
            return list;
        }
    }
}
