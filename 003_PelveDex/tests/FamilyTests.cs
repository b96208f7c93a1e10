/*
 * Checks each remaining message family in one of two ways. Messages built in code are routed, sent
 * through RoundTrip and rebuilt with Back. Hand-written tag=value bodies are framed with their
 * type and read with Decoded, which also requires the re-encoding to match the input text exactly.
 * Replies with repeated items are checked through their counts and first/next walks. Each walk
 * ends on an item whose isNull is true. Flag words are built as 1 shifted by an enum's bit index
 * and read back with Utils.IsFlagSet or Utils.IsEntitled.
 */
using System;
using System.Collections.Generic;
using PelveDex;
using Xunit;
using static PelveDex.Tests.Wire;

namespace PelveDex.Tests
{
    /// <summary>
    /// The other message families: requests built or sent by the terminal, replies with their
    /// items read through the wrappers' counts and first/next walks, and the flag words read with
    /// Utils and the enums of UdpAdminMsg.cs.
    /// </summary>
    public class FamilyTests
    {
        /// <summary>
        /// Receives a terminal's message in two reads, has the wrapper take it over and decode it,
        /// and checks that it encodes back to the same text.
        /// </summary>
        static T Decoded<T>(MsgTypesNet nType, string strBody, Func<BaseMsg, T> take) where T : BaseMsg
        {
            // The wrapper constructor receives the base message by ref through take, and no field
            // may be read until ElledorDecode has filled it.
            T msg = take(Receive(Frame(nType, ROUTING + strBody)));
            msg.ElledorDecode();
            // The same frame is built again and compared as text, so strBody must already list its
            // tags in the encoder's own order and format; a body that decodes correctly but in
            // another order fails here.
            Assert.Equal(Frame(nType, ROUTING + strBody), Encode(msg));
            return msg;
        }

        /// <summary>
        /// Counterpart for messages built in code: the fields set before RoundTrip are compared
        /// with those read from the freshly wrapped and decoded copy.
        /// </summary>
        static T Back<T>(BaseMsg msg, Func<BaseMsg, T> take) where T : BaseMsg
        {
            T back = take(RoundTrip(msg));
            back.ElledorDecode();
            return back;
        }

        [Fact]
        public void LoginAndPing()
        {
            // Process type, local port and replace flag are set only on the sending side, so the
            // round trip is what carries them.
            LoginMsg msg = Routed(new LoginMsg());
            msg.m_nProcessType = 154;
            msg.m_nLocalPort = 7001;
            msg.m_bReplaceLogin = true;
            LoginMsg back = Back(msg, b => new LoginMsg(ref b));
            Assert.Equal((154, 7001, true), (back.m_nProcessType, back.m_nLocalPort, back.m_bReplaceLogin));
            // Tag 145=84 reads into the character field as 'T', and 146=1 reads as true.
            LoginMsg reply = Decoded(MsgTypesNet.typeLoginMsg, "140=TRADER1~145=84~146=1~147=20240103 093000~152=5~155=20240105~100=9~", b => new LoginMsg(ref b));
            Assert.Equal(("TRADER1", (sbyte)'T', true, "20240103 093000", 5, "20240105", 9), (reply.m_strPid, reply.m_chStationType, reply.m_bAllowAcctMaint, reply.m_strServerTime, reply.m_nFlags, reply.m_strSettlementDate, reply.m_nFeatures));
            // PingMsg carries no checked fields, so only the message type surviving the trip is
            // tested.
            Assert.Equal(MsgTypesNet.typePingMsg, Back(Routed(new PingMsg()), b => new PingMsg(ref b)).m_nMsgType);
        }

        [Fact]
        public void ChangePasswordTakesBothFlagBits()
        {
            // Each enum value is a bit index, so its mask is 1 << index; nWeb is an unrelated bit
            // used to show that clearing the password leaves other bits alone.
            int nNew = 1 << (int)LoginFlagsNet.LIF_NEW_PASSWORD, nEdit = 1 << (int)LoginFlagsNet.LIF_EDIT_PASSWORD, nWeb = 1 << (int)LoginFlagsNet.LIF_WEB;
            // ChangePassword needs both LIF_NEW_PASSWORD and LIF_EDIT_PASSWORD; either bit alone
            // reads false.
            Assert.False(Decoded(MsgTypesNet.typeLoginMsg, "153=" + nNew + "~", b => new LoginMsg(ref b)).ChangePassword);
            Assert.False(Decoded(MsgTypesNet.typeLoginMsg, "153=" + nEdit + "~", b => new LoginMsg(ref b)).ChangePassword);
            LoginMsg msg = Decoded(MsgTypesNet.typeLoginMsg, "153=" + (nNew | nEdit | nWeb) + "~", b => new LoginMsg(ref b));
            Assert.True(msg.ChangePassword);
            // Clearing removes both password bits but keeps LIF_WEB, so tag 153 re-encodes as nWeb
            // alone.
            msg.ChangePassword = false;
            Assert.EndsWith("~153=" + nWeb + "~", Encode(msg));
            LoginMsg built = new LoginMsg();
            // On a fresh message, setting true sets exactly the two password bits, which is what
            // tag 153 then holds.
            built.ChangePassword = true;
            Assert.True(Back(Routed(built), b => new LoginMsg(ref b)).ChangePassword);
            Assert.EndsWith("~153=" + (nNew | nEdit) + "~", Encode(built));
        }

        [Fact]
        public void Accounts()
        {
            Assert.Equal("ST1", Decoded(MsgTypesNet.typeAcctListRqstMsg, "200=ST1~", b => new AcctListRqstMsg(ref b)).m_strStation);
            // Each 201 tag opens a new item, so this body yields two items; the second carries
            // only its account.
            AcctListRplyMsg list = Decoded(MsgTypesNet.typeAcctListRplyMsg, "200=ST1~201=1~131=ACCT1~203=GRP1~205=25000.5~207=3~201=2~131=ACCT2~", b => new AcctListRplyMsg(ref b));
            Assert.Equal(2, list.GetAcctCount());
            AcctGroupIdItem gi = list.GetFirstAcct();
            Assert.Equal(("ACCT1", "GRP1", 25000.5, 3), (gi.m_strAcct, gi.m_strGroupId, gi.m_fNetLiq, gi.m_nSeqNo));
            Assert.Equal("ACCT2", list.GetNextAcct().m_strAcct);
            // Past the last item the walk returns an item object whose isNull is true, so callers
            // test that and do not compare against null.
            Assert.True(list.GetNextAcct().isNull());

            Assert.Equal("ST1", Decoded(MsgTypesNet.typeAcctRqstMsg, "200=ST1~", b => new AcctRqstMsg(ref b)).m_strStation);
            // Shift binds tighter than |, so this is the OR of two separate bit masks.
            int nFlags = 1 << (int)AcctFlags.AF_MARGIN_CONTROL | 1 << (int)AcctFlags.AF_LAST, nFlags3 = 1 << (int)AcctFlags3.AF3_LITE_MODE;
            // Tag 212 opens each item; 215=67 reads as 'C', 251=2 as COVER_ONLY, and 262 carries
            // the third flag word.
            AcctRplyMsg rply = Decoded(MsgTypesNet.typeAcctRplyMsg, "200=ST1~212=1~131=ACCT1~215=67~152=" + nFlags + "~251=2~262=" + nFlags3 + "~", b => new AcctRplyMsg(ref b));
            Assert.Equal(1, rply.GetAcctCount());
            AcctItem ai = rply.GetFirstAcct();
            Assert.Equal(("ACCT1", (sbyte)'C', AcctStatus.COVER_ONLY), (ai.m_strAcct, ai.m_chAcctType, (AcctStatus)ai.m_nStatus));
            // IsFlagSet takes the bit index first and the flag word second.
            Assert.True(Utils.IsFlagSet((int)AcctFlags.AF_MARGIN_CONTROL, ai.m_nFlags) && Utils.IsFlagSet((int)AcctFlags.AF_LAST, ai.m_nFlags));
            // AF_BP_CONTROL was never put into nFlags, so its bit reads clear.
            Assert.False(Utils.IsFlagSet((int)AcctFlags.AF_BP_CONTROL, ai.m_nFlags));
            Assert.True(Utils.IsFlagSet((int)AcctFlags3.AF3_LITE_MODE, ai.m_nFlags3));
            Assert.True(rply.GetNextAcct().isNull());
        }

        [Fact]
        public void Positions()
        {
            PositionRqstMsg rqst = Routed(new PositionRqstMsg());
            // Record id and count page the request and must come back unchanged.
            rqst.m_nRecordId = 5;
            rqst.m_nRecordCnt = 100;
            PositionRqstMsg back = Back(rqst, b => new PositionRqstMsg(ref b));
            Assert.Equal((5, 100), (back.m_nRecordId, back.m_nRecordCnt));

            int nFlags = 1 << (int)PositionFlags.PF_COMPLEX_OPTION_LEG;
            // Station and account are message-level tags; 405 opens each position item, 8=69 reads
            // as 'E', and 413 shows a negative cost parsed with its sign.
            PositionRplyMsg rply = Decoded(MsgTypesNet.typePositionRplyMsg, "20=ST1~400=ACCT1~405=1~8=69~400=ACCT1~22=IBM~406=300~407=100~413=-12000.5~27=9~152=" + nFlags + "~405=2~22=MSFT~", b => new PositionRplyMsg(ref b));
            Assert.Equal(("ST1", "ACCT1", 2), (rply.m_strStation, rply.m_strAcct, rply.GetPositionItemCount()));
            PositionItem pi = rply.GetFirstPositionItem();
            Assert.Equal(((sbyte)'E', "ACCT1", "IBM", 300, 100, -12000.5, 9), (pi.m_chInstrument, pi.m_strAcct, pi.m_strSym, pi.m_nSharesBot, pi.m_nSharesSld, pi.m_fPositionCost, pi.m_nRecordId));
            Assert.True(Utils.IsFlagSet((int)PositionFlags.PF_COMPLEX_OPTION_LEG, pi.m_nFlags));
            pi = rply.GetNextPositionItem();
            // The second item has no 152 tag, so its flags stay zero.
            Assert.Equal(("MSFT", 0), (pi.m_strSym, pi.m_nFlags));

            // PositionMsg holds a single position directly, with no item walk.
            PositionMsg pos = Decoded(MsgTypesNet.typePositionMsg, "8=69~400=ACCT1~22=IBM~406=300~425=-150.25~", b => new PositionMsg(ref b));
            Assert.Equal(((sbyte)'E', "ACCT1", "IBM", 300, -150.25), (pos.m_chInstrument, pos.m_strAcct, pos.m_strSym, pos.m_nSharesBot, pos.m_fMarkToMkt));
        }

        [Fact]
        public void Orders()
        {
            OrderListRqstMsg rqst = Routed(new OrderListRqstMsg());
            rqst.m_chRqstType = (sbyte)'A';
            rqst.m_nRecordCnt = 50;
            OrderListRqstMsg back = Back(rqst, b => new OrderListRqstMsg(ref b));
            Assert.Equal(((sbyte)'A', 50), (back.m_chRqstType, back.m_nRecordCnt));

            int nFlags = 1 << (int)OrderRecordFlags.OR_TRAIL_STOP | 1 << (int)OrderRecordFlags.OR_LAST, nFlags2 = 1 << (int)OrderRecordFlags2.OR2_COMPLEX_OPTION;
            // Tag 7 is the database number, 500 opens each order item, 132=66 reads as side 'B',
            // and 152 and 153 carry the two flag words.
            OrderListRplyMsg rply = Decoded(MsgTypesNet.typeOrderListRplyMsg, "20=ST1~7=2~500=1~8=69~20=ST1~400=ACCT1~501=CL1~132=66~505=100~22=IBM~511=101.5~518=NSDQ~27=44~152="
                + nFlags + "~153=" + nFlags2 + "~500=2~501=CL2~", b => new OrderListRplyMsg(ref b));
            Assert.Equal(("ST1", 2, 2), (rply.m_strStation, rply.m_nDbsNo, rply.GetOrderUpdateItemCount()));
            OrderUpdateItem oi = rply.GetFirstOrderUpdateItem();
            Assert.Equal(("ST1", "CL1", (sbyte)'B', 100, "IBM", 101.5, "NSDQ", 44), (oi.m_strStation, oi.m_strClOrdId, oi.m_chSide, oi.m_nQty, oi.m_strSym, oi.m_fLmtPrice, oi.m_strDest, oi.m_nRecordId));
            Assert.True(Utils.IsFlagSet((int)OrderRecordFlags.OR_TRAIL_STOP, oi.m_nFlags) && Utils.IsFlagSet((int)OrderRecordFlags.OR_LAST, oi.m_nFlags));
            Assert.False(Utils.IsFlagSet((int)OrderRecordFlags.OR_AUTO_TRAIL_STOP, oi.m_nFlags));
            Assert.True(Utils.IsFlagSet((int)OrderRecordFlags2.OR2_COMPLEX_OPTION, oi.m_nFlags2));
            // The second item holds only its client order id before the walk ends.
            Assert.Equal("CL2", rply.GetNextOrderUpdateItem().m_strClOrdId);
            Assert.True(rply.GetNextOrderUpdateItem().isNull());
        }

        [Fact]
        public void Trades()
        {
            TradeListRqstMsg rqst = Routed(new TradeListRqstMsg());
            // The prior-date flag and record id are the request fields this round trip carries.
            rqst.m_bPriorTradingDate = true;
            rqst.m_nRecordId = 7;
            TradeListRqstMsg back = Back(rqst, b => new TradeListRqstMsg(ref b));
            Assert.Equal((true, 7), (back.m_bPriorTradingDate, back.m_nRecordId));

            // Tag 707 opens each trade item and 132=83 reads as side 'S'.
            TradeListRplyMsg rply = Decoded(MsgTypesNet.typeTradeListRplyMsg, "703=ST1~706=20240103~707=1~704=ACCT1~708=CL1~132=83~505=100~705=IBM~713=101.25~27=7~707=2~705=MSFT~", b => new TradeListRplyMsg(ref b));
            Assert.Equal(("ST1", "20240103", 2), (rply.m_strStation, rply.m_strDate, rply.GetTradeUpdateItemCount()));
            TradeUpdateItem ti = rply.GetFirstTradeUpdateItem();
            Assert.Equal(("ACCT1", "CL1", (sbyte)'S', 100, "IBM", 101.25, 7), (ti.m_strAcct, ti.m_strClOrdId, ti.m_chSide, ti.m_nQty, ti.m_strSym, ti.m_fExecPrice, ti.m_nRecordId));
            Assert.Equal("MSFT", rply.GetNextTradeUpdateItem().m_strSym);
            Assert.True(rply.GetNextTradeUpdateItem().isNull());
        }

        [Fact]
        public void StationsAndStationUpdate()
        {
            // Like ping, the station list request is checked only for its type.
            Assert.Equal(MsgTypesNet.typeStationListRqstMsg, Back(Routed(new StationListRqstMsg()), b => new StationListRqstMsg(ref b)).m_nMsgType);
            int nRegions = 1 << (int)TradingRegionFlags.TRF_US | 1 << (int)TradingRegionFlags.TRF_CANADA;
            // Tag 850 opens each station and 830 opens routing entries nested inside that station;
            // ST2 has none, so its routing list is empty. 251=2 reads as SUSPENDED.
            StationListRplyMsg list = Decoded(MsgTypesNet.typeStationListRplyMsg, "850=1~21=ST1~251=2~118=Pat Doe~112=" + nRegions + "~830=1~803=NSDQ~831=GS~830=2~803=ARCA~850=2~21=ST2~", b => new StationListRplyMsg(ref b));
            Assert.Equal(2, list.GetStationItemCount());
            StationItem si = list.GetFirstStationItem();
            Assert.Equal(("ST1", StationStatus.SUSPENDED, "Pat Doe"), (si.m_strStation, (StationStatus)si.m_nStatus, si.m_strName));
            Assert.True(Utils.IsFlagSet((int)TradingRegionFlags.TRF_CANADA, si.m_nRegionFlags));
            Assert.False(Utils.IsFlagSet((int)TradingRegionFlags.TRF_EUROPE, si.m_nRegionFlags));
            Assert.Equal(("NSDQ", "GS", "ARCA", 2), (si.m_listRouting[0].m_strDest, si.m_listRouting[0].m_strGiveup, si.m_listRouting[1].m_strDest, si.m_listRouting.Count));
            StationItem si2 = list.GetNextStationItem();
            Assert.Equal(("ST2", 0), (si2.m_strStation, si2.m_listRouting.Count));
            // A change made through an item after decoding is carried when the list is sent again,
            // while m_bChart, never set, reads false.
            si.m_bLoggedIn = true;
            StationItem siBack = Back(list, b => new StationListRplyMsg(ref b)).GetFirstStationItem();
            Assert.Equal((true, false), (siBack.m_bLoggedIn, siBack.m_bChart));

            // the update takes copies of the routing items it was given
            StationUpdateMsg msg = Routed(new StationUpdateMsg());
            msg.m_chAction = (sbyte)'U';
            msg.m_nStatus = (int)StationStatus.DISABLED;
            msg.m_listAcct = new List<string> { "ACCT1", "ACCT2" };
            msg.m_listStation = new List<string> { "ST2" };
            // The station's own routing list is handed over here, which is why the later pointer
            // comparison matters.
            msg.m_listRouting = si.m_listRouting;
            // Each array entry is one 32-bit word; qe_TsxVentureL1 goes into the second word at
            // its value minus 32, and IsEntitled later finds both bits from the plain enum values.
            msg._quoteEntitlements = new[] { 1 << (int)QuoteEntitlements.qePinkSheetsL1, 1 << ((int)QuoteEntitlements.qe_TsxVentureL1 - 32) };
            BaseMsg rcvd = RoundTrip(msg);
            // Native item pointers can only be compared in an unsafe block.
            unsafe { Assert.True(msg.m_listRouting[1].m_pItem != si.m_listRouting[1].m_pItem); }
            StationUpdateMsg back = new StationUpdateMsg(ref rcvd);
            back.ElledorDecode();
            // DISABLED reads back as status 1.
            Assert.Equal(((sbyte)'U', 1), (back.m_chAction, back.m_nStatus));
            Assert.Equal(new[] { "ACCT1", "ACCT2" }, back.m_listAcct);
            Assert.Equal(new[] { "ST2" }, back.m_listStation);
            // No comm list was set, yet it decodes as an empty list that Assert.Empty can check.
            Assert.Empty(back.m_listComm);
            Assert.Equal(("NSDQ", "GS", "ARCA"), (back.m_listRouting[0].m_strDest, back.m_listRouting[0].m_strGiveup, back.m_listRouting[1].m_strDest));
            // The sent message still reads its copied routing before the source list is disposed.
            Assert.Equal("ARCA", msg.m_listRouting[1].m_strDest);
            // Dispose follows every read made through list and si.
            list.Dispose();
            Assert.True(Utils.IsEntitled((int)QuoteEntitlements.qePinkSheetsL1, back.m_QuoteEntitlements));
            Assert.True(Utils.IsEntitled((int)QuoteEntitlements.qe_TsxVentureL1, back.m_QuoteEntitlements));
            Assert.False(Utils.IsEntitled((int)QuoteEntitlements.qeNyseL1, back.m_QuoteEntitlements));
        }

        [Fact]
        public void Risk()
        {
            // Station arrives in tag 21 and the master account in 800.
            RiskListRqstMsg rqst = Decoded(MsgTypesNet.typeRiskListRqstMsg, "21=ST1~800=MASTER~", b => new RiskListRqstMsg(ref b));
            Assert.Equal(("ST1", "MASTER"), (rqst.m_strStation, rqst.m_strAcct));
            // Tag 801 opens each risk item and 805=76 reads as type 'L'.
            RiskListRplyMsg rply = Decoded(MsgTypesNet.typeRiskListRplyMsg, "800=MASTER~801=1~802=ACCT1~803=NSDQ~804=EQ~805=76~806=0.25~808=5000~812=20~801=2~802=ACCT2~", b => new RiskListRplyMsg(ref b));
            Assert.Equal(("MASTER", 2), (rply.m_strAcct, rply.GetRiskItemCount()));
            RiskItem ri = rply.GetFirstRiskItem();
            Assert.Equal(("ACCT1", "NSDQ", "EQ", (sbyte)'L', 0.25, 5000, 20), (ri.m_strAcct, ri.m_strDest, ri.m_strProduct, ri.m_chType, ri.m_fMargin, ri.m_nQtyLmt, ri.m_nOpenOrderLmt));
            Assert.Equal("ACCT2", rply.GetNextRiskItem().m_strAcct);
            Assert.True(rply.GetNextRiskItem().isNull());
            // Editing a decoded item and re-sending the reply carries the new limit.
            ri.m_nOpenOrderLmt = 30;
            Assert.Equal(30, Back(rply, b => new RiskListRplyMsg(ref b)).GetFirstRiskItem().m_nOpenOrderLmt);
        }

        [Fact]
        public void Routing()
        {
            Assert.Equal("ACCT1", Decoded(MsgTypesNet.typeRoutingRqstMsg, "802=ACCT1~", b => new RoutingRqstMsg(ref b)).m_strAcct);
            // Tag 830 opens each routing item and 8=79 reads as instrument 'O'.
            RoutingRplyMsg rply = Decoded(MsgTypesNet.typeRoutingRplyMsg, "802=ACCT1~830=1~803=NSDQ~831=GS~8=79~830=2~803=ARCA~", b => new RoutingRplyMsg(ref b));
            Assert.Equal(("ACCT1", 2), (rply.m_strAcct, rply.GetRoutingCount()));
            RoutingItem ri = rply.GetFirstRouting();
            Assert.Equal(("NSDQ", "GS", (sbyte)'O'), (ri.m_strDest, ri.m_strGiveup, ri.m_chInstrument));
            Assert.Equal("ARCA", rply.GetNextRouting().m_strDest);
            Assert.True(rply.GetNextRouting().isNull());
        }

        [Fact]
        public void DestList()
        {
            Assert.Equal("ST1", Decoded(MsgTypesNet.typeDestListRqstMsg, "950=ST1~", b => new DestListRqstMsg(ref b)).m_strStation);
            // GetDestCount returns 3 from tag 952 although the body holds no destination items, so
            // the count is read from that tag and not counted from items.
            DestListRplyMsg rply = Decoded(MsgTypesNet.typeDestListRplyMsg, "950=ST1~951=2~952=3~", b => new DestListRplyMsg(ref b));
            Assert.Equal(("ST1", 2, 3), (rply.m_strStation, rply.m_nDbsNo, rply.GetDestCount()));
        }

        [Fact]
        public void MarginTiers()
        {
            Assert.Equal("ST1", Decoded(MsgTypesNet.typeMarginTierRqstMsg, "20=ST1~", b => new MarginTierRqstMsg(ref b)).m_strStation);
            MarginTierRplyMsg msg = Routed(new MarginTierRplyMsg());
            // Margin tiers are a plain list on the message, filled with object initializers
            // instead of a first/next walk; the second tier sets only its account.
            msg.m_listMarginTier = new List<MarginTierItem> { new MarginTierItem { m_strAcct = "ACCT1", m_chSide = (sbyte)'B', m_fFloorPrice = 5, m_fValue1 = 0.25 }, new MarginTierItem { m_strAcct = "ACCT2" } };
            MarginTierRplyMsg back = Back(msg, b => new MarginTierRplyMsg(ref b));
            Assert.Equal(2, back.m_listMarginTier.Count);
            MarginTierItem mt = back.m_listMarginTier[0];
            // The integer floor price 5 reads back as the double 5.0.
            Assert.Equal(("ACCT1", (sbyte)'B', 5.0, 0.25), (mt.m_strAcct, mt.m_chSide, mt.m_fFloorPrice, mt.m_fValue1));
            Assert.Equal("ACCT2", back.m_listMarginTier[1].m_strAcct);
        }
    }
}
