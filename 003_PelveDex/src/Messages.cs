using System.Collections.Generic;
using IntStimath;

// The other halves of the message wrappers: a new message to send (new XxxMsg()), a received
// one taken over (new XxxMsg(ref BaseMsg)), Detach following the record to its copy, and what a
// wrapper keeps outside its record.
namespace PelveDex
{
    public partial class IdentifyMsg
    {
        public unsafe IdentifyMsg() : base(MsgTypes.typeIdentifyMsg) { m_pMsg = NewMsg<CIdentifyMsg>(MsgTypes.typeIdentifyMsg); }
        public unsafe IdentifyMsg(ref BaseMsg msg) : base(MsgTypes.typeIdentifyMsg) { m_pMsg = TakeMsg<CIdentifyMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CIdentifyMsg*)base.m_pMsg; }
    }

    public partial class LogoutMsg
    {
        public unsafe LogoutMsg() : base(MsgTypes.typeLogoutMsg) { m_pMsg = NewMsg<CLogoutMsg>(MsgTypes.typeLogoutMsg); }
        public unsafe LogoutMsg(ref BaseMsg msg) : base(MsgTypes.typeLogoutMsg) { m_pMsg = TakeMsg<CLogoutMsg>(msg); }
    }

    public partial class GeneralMsg
    {
        public unsafe GeneralMsg() : base(MsgTypes.typeGeneralMsg) { m_pMsg = NewMsg<CGeneralMsg>(MsgTypes.typeGeneralMsg); }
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
            CQuoteSymItem* pItem = (CQuoteSymItem*)NativeList.Add(&m_pMsg->m_Syms, sizeof(CQuoteSymItem));
            NativeMsg.SetString(pItem->m_strSym, 64, strSym);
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
        public unsafe ChartRqstMsg() : base(MsgTypes.typeChartRqstMsg) { m_pMsg = NewMsg<CChartRqstMsg>(MsgTypes.typeChartRqstMsg); }
        public unsafe ChartRqstMsg(ref BaseMsg msg) : base(MsgTypes.typeChartRqstMsg) { m_pMsg = TakeMsg<CChartRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CChartRqstMsg*)base.m_pMsg; }
    }

    public partial class ChartRplyMsg
    {
        public unsafe ChartRplyMsg() : base(MsgTypes.typeChartRplyMsg) { m_pMsg = NewMsg<CChartRplyMsg>(MsgTypes.typeChartRplyMsg); }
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
            for (int i = 0; i < 2; i++)
                m_pMsg->m_QuoteEntitlements[i] = _quoteEntitlements != null && i < _quoteEntitlements.Length ? _quoteEntitlements[i] : 0;
        }

        protected override unsafe void OnDecoded()
        {
            _quoteEntitlements = new int[] { m_pMsg->m_QuoteEntitlements[0], m_pMsg->m_QuoteEntitlements[1] };
        }
    }

    public partial class AcctUpdateMsg
    {
        public unsafe AcctUpdateMsg() : base(MsgTypes.typeAcctUpdateMsg) { m_pMsg = NewMsg<CAcctMaintRqstMsg>(MsgTypes.typeAcctUpdateMsg); }
        public unsafe AcctUpdateMsg(ref BaseMsg msg) : base(MsgTypes.typeAcctUpdateMsg) { m_pMsg = TakeMsg<CAcctMaintRqstMsg>(msg); }
        public unsafe override void Detach() { base.Detach(); m_pMsg = (CAcctMaintRqstMsg*)base.m_pMsg; }

        protected override unsafe void OnEncoding()
        {
            WireCodec.FreeList(&m_pMsg->m_MarginTiers, typeof(CMarginTierItem));
            foreach (MarginTierItem mt in m_listMarginTier)
            {
                CMarginTierItem* p = (CMarginTierItem*)NativeList.Add(&m_pMsg->m_MarginTiers, sizeof(CMarginTierItem));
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

        protected override unsafe void OnDecoded()
        {
            m_listMarginTier = new List<MarginTierItem>();
            for (CMarginTierItem* p = (CMarginTierItem*)NativeList.First(&m_pMsg->m_MarginTiers); p != null;
                p = (CMarginTierItem*)NativeList.Next(&m_pMsg->m_MarginTiers))
            {
                m_listMarginTier.Add(new MarginTierItem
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
        }
    }
}
