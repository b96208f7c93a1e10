/*
 * Checks the framing and ownership rules the messages rely on, using Wire's helpers, or a Receiver
 * directly where a read must be allowed to fail. It covers both header encodings and how a partial
 * buffer is held until a message is whole. It also covers routing tags 3 to 6 and the reject tags,
 * walks over repeated items, and the flag and entitlement bit helpers. Last comes which wrapper
 * frees the CBaseMsg record. A wrapper built over a received BaseMsg shares its record and marks
 * the received one FLAG_NO_DELETE, and Detach turns a borrower into the owner of its own copy.
 */
using System.Collections.Generic;
using System.Text;
using IntImath;
using PelveDex;
using Xunit;
using static PelveDex.Tests.Wire;

namespace PelveDex.Tests
{
    /// <summary>
    /// The rules the messages rest on: framing, routing info, item walks, entitlement words and
    /// who frees a record.
    /// </summary>
    public unsafe class RuleTests
    {
        /// <summary>
        /// Builds a routed GeneralMsg; bEncoding2 switches it to the binary-prefixed encoding 2.
        /// </summary>
        static GeneralMsg General(int nAction, string strValue, bool bEncoding2 = false)
        {
            GeneralMsg msg = Routed(new GeneralMsg());
            msg.m_nAction = nAction;
            msg.m_strValue = strValue;
            if (bEncoding2)
                msg.m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_2;
            return msg;
        }

        [Fact]
        public void HeaderBounds()
        {
            string str1 = Encode(General(1, "x"));
            // The encoding-1 header is always 16 characters: "1=", six length digits, "~2=", four
            // type digits and "~". So the body length is the total minus 16, and the body opens
            // with Routed's host under tag 3.
            Assert.StartsWith("1=" + (str1.Length - 16).ToString("D6") + "~2=0032~3=StationUser~", str1);
            byte[] rg2 = Encoding.ASCII.GetBytes(Encode(General(1, "x", true)));
            // The encoding-2 header is 11 bytes: a 0x02 byte, six length digits and four type
            // digits, here 0032 for GeneralMsg.
            Assert.Equal("\u0002" + (rg2.Length - 11).ToString("D6") + "0032", Encoding.ASCII.GetString(rg2, 0, 11));

            BaseMsg msg = new BaseMsg();
            // A return of 1 means fewer than 11 bytes are available, 2 a non-digit in the length,
            // and 0 a whole header. The header is accepted with only its own 11 bytes present, so
            // the caller must still compare m_nMsgLen with what it holds.
            Assert.Equal(1, msg.ElledorDecodeHeader2(ref rg2, 0, 10));
            byte[] rgBad = Encoding.ASCII.GetBytes("\u000200001x0032");
            Assert.Equal(2, msg.ElledorDecodeHeader2(ref rgBad, 0, rgBad.Length));
            Assert.Equal(0, msg.ElledorDecodeHeader2(ref rg2, 0, 11));
            Assert.Equal((rg2.Length, rg2.Length - 11, 11, MsgTypesNet.typeGeneralMsg, (sbyte)MsgEncoding.ELLEDOR_MSG_TYPE_2),
                (msg.m_nMsgLen, msg.m_nMsgBodyLen, msg.m_nStartOfMsgBody, msg.m_nMsgType, msg.m_chEncoding));
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void PartialDataIsKeptUntilWhole(bool bEncoding2)
        {
            string strFirst = Encode(General(22, "3", bEncoding2));
            byte[] rg = Encoding.ASCII.GetBytes(strFirst + Encode(General(12, "", bEncoding2)));
            Receiver rcv = new Receiver();
            for (int i = 0; i < rg.Length; i++)
            {
                rcv.Receive(new[] { rg[i] });
                // With one byte per read, nothing is framed until the first message's last byte
                // arrives, and the second appears only with the final byte. Each read shifts
                // leftover bytes to the front of the buffer.
                Assert.Equal(i < strFirst.Length - 1 ? 0 : i < rg.Length - 1 ? 1 : 2, rcv.m_listMsgs.Count);
            }
            BaseMsg second = rcv.m_listMsgs[1];
            // Encoding-2 messages take their source host from ElledorDecodeBase2 rather than the
            // routing-info parse.
            Assert.Equal("StationUser", second.m_strSourceHostName);
            GeneralMsg msg = new GeneralMsg(ref second);
            msg.ElledorDecode();
            Assert.Equal(12, msg.m_nAction);
        }

        [Fact]
        public void RoutingInfoMustBeThere()
        {
            // Routing fails with tags 3 to 5 absent, with 6 absent, with 6 not numeric, and with a
            // tag cut off before its '='. Receiver still keeps each message and records false,
            // which Wire.Receive would reject.
            foreach (string strBody in new[] { "40=1~", "3=a~4=b~5=1~", "3=a~4=b~5=1~6=x~", "3=a~4" })
            {
                Receiver rcv = new Receiver();
                rcv.Receive(Encoding.ASCII.GetBytes(Frame(MsgTypesNet.typeGeneralMsg, strBody)));
                Assert.False(rcv.m_listRoutingOk[0], strBody);
            }
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeGeneralMsg, "3=host~4=127.0.0.1~5=1~6=4294967295~40=1~"));
            // Thread id 4294967295, which is 2^32 - 1, reads back as -1.
            Assert.Equal(("host", "127.0.0.1", 1, -1), (rcvd.m_strSourceHostName, rcvd.m_strSourceIp, rcvd.m_nSourcePort, rcvd.m_nSourceThreadId));
            Assert.False(rcvd.IsReject());
            // Tag 9=1 marks a reject, and reason 10=33 matches rejectInvalidSym and no other
            // reason.
            BaseMsg reject = Receive(Frame(MsgTypesNet.typeGeneralMsg, ROUTING + "9=1~10=33~"));
            Assert.True(reject.IsReject() && reject.IsRejectReason(MsgRejectReasonsNet.rejectInvalidSym));
            Assert.False(reject.IsRejectReason(MsgRejectReasonsNet.rejectUnknown));
            Assert.Throws<System.FormatException>(() =>
            {
                // A trailing tag with no '=' passes the routing check but makes ElledorDecode
                // throw FormatException.
                BaseMsg bad = Receive(Frame(MsgTypesNet.typeGeneralMsg, ROUTING + "40=1~41"));
                new GeneralMsg(ref bad).ElledorDecode();
            });
        }

        [Fact]
        public void ItemWalksEndAndRestart()
        {
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeChartRplyMsg, ROUTING + "88=1~89=1~88=2~89=2~88=3~89=3~"));
            ChartRplyMsg msg = new ChartRplyMsg(ref rcvd);
            msg.ElledorDecode();
            List<int> list = new List<int>();
            // The walk ends when m_pItem is null; after the end, further Next calls stay null, and
            // First starts over.
            for (ChartItem ci = msg.GetFirstChartItem(); ci.m_pItem != null; ci = msg.GetNextChartItem())
                list.Add(ci.m_nVolume);
            Assert.Equal(new[] { 1, 2, 3 }, list);
            Assert.True(msg.GetNextChartItem().m_pItem == null);
            Assert.Equal(1, msg.GetFirstChartItem().m_nVolume);

            // A body of routing only gives no quote items, so the first item reports IsNull.
            BaseMsg empty = Receive(Frame(MsgTypesNet.typeQuoteRplyMsg, ROUTING));
            QuoteRplyMsg qr = new QuoteRplyMsg(ref empty);
            qr.ElledorDecode();
            Assert.True(qr.GetFirstQuoteItem().IsNull());
        }

        [Fact]
        public void FlagAndEntitlementBits()
        {
            // IsFlagSet takes the value first and the mask second: 3 has the 8 bit clear, so it is
            // true only if set means any overlap. Checked case by case, 3 & 8 is 0 yet true, 2 & 8
            // false, and 31 with int.MinValue true, so the arguments are not a plain mask test.
            Assert.True(Utils.IsFlagSet(3, 8));
            Assert.False(Utils.IsFlagSet(2, 8));
            Assert.True(Utils.IsFlagSet(31, int.MinValue));
            // Word 134217728 has only bit 27 set, and 33 has bits 0 and 5.
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeStationConfigMsg, ROUTING + "123=134217728,33~"));
            StationConfigMsg msg = new StationConfigMsg(ref rcvd);
            msg.ElledorDecode();
            int[] rgWords = msg.m_QuoteEntitlements;
            Assert.True(Utils.IsEntitled((int)QuoteEntitlements.qePinkSheetsL1, rgWords));
            Assert.True(Utils.IsEntitled((int)QuoteEntitlements.qe_LseIntlEquityL1, rgWords));
            Assert.True(Utils.IsEntitled((int)QuoteEntitlements.qe_TsxVentureL1, rgWords));
            Assert.False(Utils.IsEntitled((int)QuoteEntitlements.qeNasdaqTdds, rgWords));
            Assert.False(Utils.IsEntitled((int)QuoteEntitlements.qeNyseL1, rgWords));
        }

        [Fact]
        public void DisposeFreesOwnedRecordsOnly()
        {
            GeneralMsg own = General(1, "a");
            own.Dispose();
            // Disposing an owned record leaves the wrapper null, and a second Dispose must not
            // throw.
            Assert.True(own.isNull());
            own.Dispose();

            // taken over, the received message borrows the record: its Dispose leaves it alone
            BaseMsg rcvd = RoundTrip(General(23, "1 2"));
            GeneralMsg msg = new GeneralMsg(ref rcvd);
            // The wrapper's constructor points it at rcvd's record and sets FLAG_NO_DELETE on
            // rcvd, so rcvd.Dispose below leaves the record for msg to decode and free.
            Assert.NotEqual(0, rcvd.m_usFlag & ElledorMessage.FLAG_NO_DELETE);
            Assert.True(rcvd.m_pMsg == msg.m_pMsg);
            rcvd.Dispose();
            msg.ElledorDecode();
            Assert.Equal("1 2", msg.m_strValue);
            msg.Dispose();
        }

        [Fact]
        public void DetachGivesABorrowerItsOwnCopy()
        {
            BaseMsg rcvd = RoundTrip(General(23, "1 2"));
            GeneralMsg msg = new GeneralMsg(ref rcvd);
            CBaseMsg* pShared = rcvd.m_pMsg;
            // rcvd is the flagged borrower here, so Detach gives it its own copy and clears the
            // flag; after msg frees the shared record, rcvd still has its type, host and body.
            rcvd.Detach();
            Assert.True(rcvd.m_pMsg != pShared);
            Assert.Equal(0, rcvd.m_usFlag & ElledorMessage.FLAG_NO_DELETE);
            msg.Dispose();
            Assert.Equal(MsgTypesNet.typeGeneralMsg, rcvd.m_nMsgType);
            Assert.Equal("StationUser", rcvd.m_strSourceHostName);
            GeneralMsg again = new GeneralMsg(ref rcvd);
            again.ElledorDecode();
            Assert.Equal("1 2", again.m_strValue);

            // an owned record stays where it is
            CBaseMsg* pOwn = again.m_pMsg;
            // Without FLAG_NO_DELETE, Detach makes no copy.
            again.Detach();
            Assert.True(again.m_pMsg == pOwn);

            // LogoutMsg's, LoginMsg's and OrderListRplyMsg's own Detach, for a wrapper made to borrow
            BaseMsg rcvdLogout = Receive(Frame(MsgTypesNet.typeLogoutMsg, ROUTING + "20=TRADER1~"));
            LogoutMsg logout = new LogoutMsg(ref rcvdLogout);
            DetachBorrowed(logout, rcvdLogout);
            Assert.Equal("TRADER1", logout.m_strStation);
            BaseMsg rcvdLogin = Receive(Frame(MsgTypesNet.typeLoginMsg, ROUTING + "140=TRADER1~"));
            LoginMsg login = new LoginMsg(ref rcvdLogin);
            DetachBorrowed(login, rcvdLogin);
            Assert.Equal("TRADER1", login.m_strPid);
            BaseMsg rcvdOrders = Receive(Frame(MsgTypesNet.typeOrderListRplyMsg, ROUTING + "20=ST1~500=1~501=CL1~"));
            OrderListRplyMsg orders = new OrderListRplyMsg(ref rcvdOrders);
            DetachBorrowed(orders, rcvdOrders);
            Assert.Equal(("ST1", "CL1"), (orders.m_strStation, orders.GetFirstOrderUpdateItem().m_strClOrdId));
            // The detached copy belongs to orders, so its Dispose frees it.
            orders.Dispose();
            Assert.True(orders.isNull());
        }

        /// <summary>
        /// Detaches a wrapper that borrows rcvd's record, frees that record and decodes the copy.
        /// </summary>
        static void DetachBorrowed(BaseMsg msg, BaseMsg rcvd)
        {
            // Setting the flag makes the wrapper a borrower so Detach copies. Clearing rcvd's flag
            // then lets rcvd free the original record, proving the wrapper decodes from its own
            // copy.
            msg.m_usFlag |= ElledorMessage.FLAG_NO_DELETE;
            msg.Detach();
            Assert.True(msg.m_pMsg != rcvd.m_pMsg);
            Assert.Equal(0, msg.m_usFlag & ElledorMessage.FLAG_NO_DELETE);
            rcvd.m_usFlag = 0;
            rcvd.Dispose();
            msg.ElledorDecode();
        }

        [Fact]
        public void AcctUpdateCarriesItsMarginTiers()
        {
            AcctUpdateMsg msg = Routed(new AcctUpdateMsg());
            // The second tier leaves every other field at its default; only its account and floor
            // price are checked after the round trip.
            msg.m_listMarginTier.Add(new MarginTierItem { m_chInstrument = (sbyte)'E', m_strAcct = "A1", m_chSide = (sbyte)'B', m_fFloorPrice = 5, m_chType1 = 1, m_fValue1 = 0.25, m_chType2 = 2, m_fValue2 = 0.5 });
            msg.m_listMarginTier.Add(new MarginTierItem { m_strAcct = "A2", m_fFloorPrice = 2.5 });
            msg.m_chAction = (sbyte)'U';
            msg.m_fDayBuyPower = 100000.5;
            BaseMsg rcvd = RoundTrip(msg);
            AcctUpdateMsg back = new AcctUpdateMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(((sbyte)'U', 100000.5, 2), (back.m_chAction, back.m_fDayBuyPower, back.m_listMarginTier.Count));
            MarginTierItem mt = back.m_listMarginTier[0];
            Assert.Equal(((sbyte)'E', "A1", (sbyte)'B', 5.0, (sbyte)1, 0.25, (sbyte)2, 0.5), (mt.m_chInstrument, mt.m_strAcct, mt.m_chSide, mt.m_fFloorPrice, mt.m_chType1, mt.m_fValue1, mt.m_chType2, mt.m_fValue2));
            Assert.Equal(("A2", 2.5), (back.m_listMarginTier[1].m_strAcct, back.m_listMarginTier[1].m_fFloorPrice));
        }
    }
}
