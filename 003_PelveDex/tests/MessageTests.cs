/*
 * Round-trips each message type through Wire's helpers. A message is either built here with
 * Routed's source values and encoded, or written as a terminal-style encoding-1 frame from literal
 * tag=value~ text. Receive splits the bytes into two reads and returns the one framed BaseMsg. A
 * typed wrapper is then built over it by ref, and ElledorDecode fills the wrapper's fields. Where
 * a test starts from literal text, re-encoding the decoded wrapper must give back that exact
 * frame, so tag order and repeated tags are checked too.
 */
using PelveDex;
using Xunit;
using static PelveDex.Tests.Wire;

namespace PelveDex.Tests
{
    /// <summary>
    /// Each message StockChart uses: built or sent by the terminal, encoded, received in two
    /// reads, taken over by its wrapper and decoded.
    /// </summary>
    public class MessageTests
    {
        [Fact]
        public void Identify()
        {
            IdentifyMsg msg = Routed(new IdentifyMsg());
            msg.m_strPid = "StationUser";
            msg.m_nProcessType = 154;
            msg.m_dwThreadId = 50123;
            // RoundTrip has already compared type and routing fields; the wrapper built next
            // shares rcvd's record, and its fields stay unset until ElledorDecode runs.
            BaseMsg rcvd = RoundTrip(msg);
            IdentifyMsg back = new IdentifyMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(MsgTypesNet.typeIdentifyMsg, back.m_nMsgType);
            Assert.Equal("StationUser", back.m_strPid);
            Assert.Equal(154, back.m_nProcessType);
            // The thread id comes back unsigned, hence the 50123u literal.
            Assert.Equal(50123u, back.m_dwThreadId);
        }

        [Fact]
        public void Logout()
        {
            // StockChart sends it without routing info; the terminal's names a station
            Assert.Equal(MsgTypesNet.typeLogoutMsg, Receive(Encode(new LogoutMsg())).m_nMsgType);
            // ROUTING names the source host Terminal, and tag 20 fills the station.
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeLogoutMsg, ROUTING + "20=TRADER1~"));
            LogoutMsg back = new LogoutMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal("TRADER1", back.m_strStation);
            Assert.Equal("Terminal", back.m_strSourceHostName);
        }

        [Fact]
        public void General()
        {
            GeneralMsg msg = Routed(new GeneralMsg());
            msg.m_nAction = 21;
            // The value's commas, spaces and '=' must come back unchanged.
            msg.m_strValue = "=IBM 240119C00150000, ,3";
            BaseMsg rcvd = RoundTrip(msg);
            GeneralMsg back = new GeneralMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(21, back.m_nAction);
            Assert.Equal("=IBM 240119C00150000, ,3", back.m_strValue);
        }

        [Fact]
        public void QuoteRqst()
        {
            QuoteRqstMsg msg = Routed(new QuoteRqstMsg());
            msg.m_nLevel = 1;
            msg.m_nRqstId = -999;
            msg.m_bRegistering = true;
            msg.m_bSnapQuote = true;
            msg.m_chTimeSalesType = (sbyte)'N';
            msg.m_chMarket = (sbyte)'*';
            msg.m_nFundamentalData = 1;
            // Two symbols are added; the text must hold the first as tag 22 followed by its
            // exchange under tag 24, and the byte-for-byte re-encode at the end also covers the
            // second symbol and the flags.
            msg.AddSym("IBM", "*");
            msg.AddSym("MSFT", "Q");
            string strWire = Encode(msg);
            Assert.Contains("22=IBM~24=42~", strWire);
            BaseMsg rcvd = Receive(strWire);
            QuoteRqstMsg back = new QuoteRqstMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(-999, back.m_nRqstId);
            Assert.True(back.m_bRegistering && back.m_bSnapQuote);
            Assert.Equal((sbyte)'N', back.m_chTimeSalesType);
            Assert.Equal(strWire, Encode(back));
        }

        [Fact]
        public void QuoteRplyWithItems()
        {
            // The company name appears under tag 25 both before and after the item block that
            // opens at 60; the exact re-encode below shows both copies are kept. Tag 24=78 decodes
            // to exchange 'N'.
            string strBody = ROUTING + "25=INTL BUSINESS MACHINES~60=1~22=IBM~24=78~61=101.25~62=2~63=5000000~"
                + "64=101.2~65=101.3~66=102~67=100~68=100.5~69=100.75~25=INTL BUSINESS MACHINES~";
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeQuoteRplyMsg, strBody));
            QuoteRplyMsg back = new QuoteRplyMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(1, back.GetQuoteItemCount());
            QuoteItem qi = back.GetFirstQuoteItem();
            Assert.Equal(("IBM", (sbyte)'N', 101.25, 2, 5000000, 100.75), (qi.m_strSym, qi.m_chExch, qi.m_fLastPrice, qi.m_nPriceDisplay, qi.m_nAvgVolume, qi.m_fClosePrice));
            Assert.Equal("INTL BUSINESS MACHINES", qi.m_strCompanyName);
            Assert.Equal(Frame(MsgTypesNet.typeQuoteRplyMsg, strBody), Encode(back));
        }

        [Fact]
        public void Quote()
        {
            // Tag 76 holds the valid-field flags; 65 decodes with last price and pre/post last
            // price set and bid price unset.
            string strBody = ROUTING + "22=IBM@N~61=101.25~71=100~72=-1~73=093015~26=127~76=65~";
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeQuoteMsg, strBody));
            QuoteMsg back = new QuoteMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(("IBM@N", 101.25, 100, -1, "093015", 127), (back.m_strSym, back.m_fLastPrice, back.m_nLastSize, back.m_nPrePostLastSize, back.m_strUpdateTime, back.m_nEntitlement));
            Assert.True(back.m_bitValidFields_m_bLastPrice && back.m_bitValidFields_m_bPrePostLastPrice);
            Assert.False(back.m_bitValidFields_m_bBidPrice || back.m_bitFlags_m_bBovespaAuction);
            // Clearing only the last-price flag turns 76=65 into 76=64 while 61 is still written,
            // and setting m_fBidPrice alone adds 64=101.2 between 61 and 71.
            back.m_bitValidFields_m_bLastPrice = false;
            back.m_fBidPrice = 101.2;
            Assert.Equal(Frame(MsgTypesNet.typeQuoteMsg, ROUTING + "22=IBM@N~61=101.25~64=101.2~71=100~72=-1~73=093015~26=127~76=64~"), Encode(back));
        }

        [Fact]
        public void ChartRqst()
        {
            ChartRqstMsg msg = Routed(new ChartRqstMsg());
            msg.m_strSym = "MSFT";
            msg.m_chExch = (sbyte)'*';
            msg.m_nRqstFields = 1;
            msg.m_strStartTime = "20240102000000";
            msg.m_strEndTime = "20240131235959";
            msg.m_nRecordId = 7;
            msg.m_strId = "T1";
            msg.m_nInterval = 5;
            // A negative duration and '<' request type must round-trip, and the start and end
            // times travel as plain digit strings.
            msg.m_nDuration = -1;
            msg.m_nGranularity = 3;
            msg.m_nMinItems = 402;
            msg.m_chRqstType = (sbyte)'<';
            BaseMsg rcvd = RoundTrip(msg);
            ChartRqstMsg back = new ChartRqstMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(("MSFT", "20240102000000", "20240131235959", "T1"), (back.m_strSym, back.m_strStartTime, back.m_strEndTime, back.m_strId));
            Assert.Equal((7, 5, -1, 3, 402, (sbyte)'<', (sbyte)'*', 1), (back.m_nRecordId, back.m_nInterval, back.m_nDuration, back.m_nGranularity, back.m_nMinItems, back.m_chRqstType, back.m_chExch, back.m_nRqstFields));
        }

        [Fact]
        public void ChartRplyWithItems()
        {
            // Each chart item opens with tag 88. The first item also carries id 28 and record id
            // 27; the second does not, so it decodes to "" and 0. Its 4-digit time is kept as
            // written, like the first item's 12-digit one.
            string strBody = ROUTING + "23=MSFT@X~26=127~"
                + "88=1~89=1000~66=10.5~67=9.5~90=10~91=10.25~92=202401020930~28=T1~27=7~"
                + "88=2~89=500~66=11~67=10~90=10.25~91=10.75~92=0935~";
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeChartRplyMsg, strBody));
            ChartRplyMsg back = new ChartRplyMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(("MSFT@X", 127, 2), (back.m_strSym, back.m_nEntitlement, back.GetChartItemCount()));
            ChartItem ci = back.GetFirstChartItem();
            // Tags 90 and 91 become the in and out prices, and 66 and 67 become high and low.
            Assert.Equal((1000, 10.0, 10.25, 10.5, 9.5, "202401020930", "T1", 7), (ci.m_nVolume, ci.m_fInPrice, ci.m_fOutPrice, ci.m_fHighPrice, ci.m_fLowPrice, ci.m_strTime, ci.m_strId, ci.m_nRecordId));
            ci = back.GetNextChartItem();
            Assert.Equal((500, "0935", "", 0), (ci.m_nVolume, ci.m_strTime, ci.m_strId, ci.m_nRecordId));
            Assert.Equal(Frame(MsgTypesNet.typeChartRplyMsg, strBody), Encode(back));
        }

        [Fact]
        public void StationConfig()
        {
            // Tag 123 is a comma list of entitlement words; 134217728 is 1 << 27.
            string strBody = ROUTING + "21=ST1~100=5~108=1~110=250000.5~118=Pat Doe~123=134217728,3~";
            BaseMsg rcvd = Receive(Frame(MsgTypesNet.typeStationConfigMsg, strBody));
            StationConfigMsg back = new StationConfigMsg(ref rcvd);
            back.ElledorDecode();
            Assert.Equal(("ST1", 5, true, 250000.5, "Pat Doe"), (back.m_strStation, back.m_nFeatures, back.m_bChart, back.m_nEqDollarLmt, back.m_strName));
            Assert.Equal(new[] { 1 << 27, 3 }, back.m_QuoteEntitlements);
            // The encoder writes tag 123 from _quoteEntitlements, so replacing it makes the text
            // end in 123=0,256, since 256 is 1 << 8.
            back._quoteEntitlements = new[] { 0, 1 << 8 };
            back.m_chLiteMode = (sbyte)'L';
            Assert.EndsWith("~123=0,256~", Encode(back));
            // Lite mode was absent from the received body, yet after being set it must survive a
            // fresh encode and receive.
            BaseMsg again = RoundTrip(back);
            StationConfigMsg lite = new StationConfigMsg(ref again);
            lite.ElledorDecode();
            Assert.Equal((sbyte)'L', lite.m_chLiteMode);
        }
    }
}
