// The native message records: the fields each wrapper reads and writes, laid out as unmanaged
// structs in zeroed memory (see NativeMsg.Alloc). A message record starts with its CBaseMsg
// header; lists of items are CItemList chains of __POSITION nodes.
using System.Runtime.InteropServices;
using PelveDex;
using IntStimath;

namespace PelveDex
{
    /// <summary>
    /// This record carries only the header, so its size is sizeof(CBaseMsg).
    /// </summary>
    public struct CPingMsg
    {
        /// <summary>
        /// This is the first field of a sequentially laid out struct, so it sits at offset 0. A
        /// pointer to any message record, cast to CBaseMsg*, therefore reaches the header that the
        /// calls in CBaseMsgMethods read, such as m_bReject and m_nRejectReason.
        /// </summary>
        public CBaseMsg m_Base;
    }

    /// <summary>
    /// This request has no body of its own; all it carries is in m_Base.
    /// </summary>
    public struct CStationListRqstMsg
    {
        public CBaseMsg m_Base;
    }

    /// <summary>
    /// This is one node's data in CAcctListRplyMsg.m_AcctGroupIdItems. NativeList.Add allocates it
    /// in the same zeroed block as its __POSITION node, directly after the node, so any field the
    /// filler never sets reads as 0.
    /// </summary>
    public unsafe struct CAcctGroupIdItem
    {
        /// <summary>
        /// A CSZ holds its text inline. NativeMsg.SetString(CSZ*, s) writes at most CSZ.CAPACITY -
        /// 1 characters and zero-fills the rest, so a longer value is cut and still ends in a zero.
        /// Each char is narrowed to an sbyte, so only its low byte is kept.
        /// </summary>
        public CSZ m_szAcct;
        public CSZ m_szDescription;
        public CSZ m_szGroupId;
        public CSZ m_szBoGroupId;
        public double m_fNetLiq;
        public double m_fMaintExcess;
        public int m_nSeqNo;
        public CSZ m_szCommName;
        public double m_fEquity;
        public double m_fSMA;
        public double m_fCashAvailable;
    }

    /// <summary>
    /// This is the full account record in CAcctRplyMsg.m_AcctItems, reached through
    /// NativeMsg.FirstAcctItem and NextAcctItem. Many of its fields reappear in CAcctMaintRqstMsg,
    /// which holds the text as CSTRING instead of CSZ.
    /// </summary>
    public unsafe struct CAcctItem
    {
        public CSZ m_szAcct;
        public CSZ m_szDescription;
        public CSZ m_szGroupId;
        public CSZ m_szServerId;
        public CSZ m_szBoAcct;
        /// <summary>
        /// Single-character codes are sbyte, one byte each, the same width as the characters of a
        /// CSZ.
        /// </summary>
        public sbyte m_chAcctType;
        public sbyte m_chAcctClass;
        public sbyte m_chOrigin;
        public sbyte m_chOatsAcctType;
        public int m_nShortSaleEnforcement;
        public int m_nLongSaleEnforcement;
        public double m_fExposureLmt;
        public bool m_bExemptHardToBorrow;
        public CSZ m_szClearId;
        public CSZ m_szBoGroupId;
        public CSZ m_szAggregateId;
        public int m_nFlags;
        public sbyte m_chLiteMode;
        public CSZ m_szCommName;
        public double m_fRate;
        public sbyte m_chUnit;
        public double m_fMin;
        public double m_fMax;
        public double m_fAddition;
        public bool m_bPassThru;
        public CSZ m_szOptionsCommName;
        public double m_fOptionsRate;
        public sbyte m_chOptionsUnit;
        public double m_fOptionsMin;
        public double m_fOptionsMax;
        public double m_fOptionsAddition;
        public bool m_bCarryOverPosition;
        public double m_fNetLiq;
        public double m_fMaintExcess;
        public CSZ m_szUser1;
        public CSZ m_szUser2;
        public CSZ m_szUser3;
        public CSZ m_szUser4;
        public CSZ m_szUser5;
        public double m_fEquity;
        public sbyte m_chInstrument;
        public CSZ m_szUpdateTime;
        public CSZ m_szUpdatePid;
        public CSZ m_szUpdateIp;
        public int m_nSeqNo;
        public double m_fMaxLoss;
        public double m_fMaxLossLite;
        public sbyte m_chMaxLossAction;
        public double m_fMinBal;
        public sbyte m_chMinBalAction;
        public int m_nStatus;
        public int m_nFlags2;
        public CSZ m_szNotes;
        public int m_nGetBuyPower;
        public double m_fDayMulti;
        public double m_fNightMulti;
        public double m_fDayBuyPower;
        public double m_fDayBuyPowerLite;
        public double m_fNightBuyPower;
        public double m_fNightBuyPowerLite;
        public int m_nMaxOptionsPos;
        public double m_fExchSurplus;
        public int m_nFlags3;
        public int m_nFlags4;
        public sbyte m_chLmpAction;
        public int m_nLmpThreshold;
        public int m_nLmpPercent;
        public CSZ m_szBaseCurrency;
        public double m_fMinSymPrice;
        public double m_fMaxSymPrice;
        public int m_nMaxOpenOrders;
        public int m_nMaxOpenOrdersLite;
        public int m_nMaxOpenQty;
        public double m_fDayFloatBp;
        public double m_fNightFloatBp;
        public double m_fMaxLossPct;
        public double m_fMaxLossPctLite;
        public int m_nMaxQty;
        public int m_nMaxOptionsQty;
        public double m_fMaxDollar;
        public double m_fMaxOptionsDollar;
        public double m_fAwayValue;
        public double m_fOptionsAwayValue;
        public int m_nAwayUnit;
        public int m_nOptionsAwayUnit;
        public int m_nMinAvgDailyVol;
        public double m_fSMA;
        public double m_fCashAvailable;
    }

    /// <summary>
    /// A reply that pairs a station name with the list of account-group items built for it.
    /// </summary>
    public unsafe struct CAcctListRplyMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_szStation;
        /// <summary>
        /// The Items attribute names the type that each node's data holds.
        /// NativeMsg.FirstAcctGroupIdItem and NextAcctGroupIdItem cast that data to
        /// CAcctGroupIdItem*. The walk cursor is this field's own m_pPos, so two walks over one
        /// reply running at the same time move the same cursor.
        /// </summary>
        [Items(typeof(CAcctGroupIdItem))] public CItemList m_AcctGroupIdItems;
        /// <summary>
        /// This count is derived, not stored. It reads the list's m_nCount, which only
        /// NativeList.Add raises: after three Add calls it is 3, and on a freshly zeroed reply with
        /// no items it is 0.
        /// </summary>
        public int m_nAcctCount { get { return m_AcctGroupIdItems.m_nCount; } }
    }

    /// <summary>
    /// The request carries just the station whose account list is wanted.
    /// </summary>
    public unsafe struct CAcctListRqstMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_szStation;
    }

    /// <summary>
    /// This reply has the same shape as CAcctListRplyMsg, but its list holds full CAcctItem
    /// records.
    /// </summary>
    public unsafe struct CAcctRplyMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_szStation;
        /// <summary>
        /// NativeMsg.FirstAcctItem resets the cursor to the head, and NextAcctItem advances it;
        /// both return null once the list is exhausted or empty.
        /// </summary>
        [Items(typeof(CAcctItem))] public CItemList m_AcctItems;
        /// <summary>
        /// This equals the number of NativeList.Add calls made on m_AcctItems, not a value set
        /// separately.
        /// </summary>
        public int m_nAcctCount { get { return m_AcctItems.m_nCount; } }
    }

    public unsafe struct CAcctRqstMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_szStation;
    }

    /// <summary>
    /// An account change request whose text fields are CSTRING. NativeMsg.SetString(CSTRING*, s)
    /// writes UTF-16 chars into m_strValue._Bx._Buf, at most CStringBuffer.CAPACITY - 1 of them,
    /// then zero-fills up to the capacity.
    /// </summary>
    public unsafe struct CAcctMaintRqstMsg
    {
        public CBaseMsg m_Base;
        public bool m_bExemptHardToBorrow;
        public int m_nShortSaleEnforcement;
        public CSTRING m_sAggregateId;
        public CSTRING m_sClearId;
        public int m_nLongSaleEnforcement;
        public double m_fExposureLmt;
        public CSTRING m_sBoAcct;
        public CSTRING m_sBoGroupId;
        public sbyte m_chAcctType;
        public sbyte m_chAcctClass;
        public sbyte m_chLiteMode;
        public CSTRING m_sServerId;
        public CSTRING m_sUpdateTime;
        public CSTRING m_sCommName;
        public double m_fRate;
        public sbyte m_chUnit;
        public double m_fMin;
        public double m_fMax;
        public double m_fAddition;
        public bool m_bPassThru;
        public CSTRING m_sOptionsCommName;
        public double m_fOptionsRate;
        public sbyte m_chOptionsUnit;
        public double m_fOptionsMin;
        public double m_fOptionsMax;
        public double m_fOptionsAddition;
        public bool m_bCarryOverPosition;
        public double m_fNetLiq;
        public double m_fMaintExcess;
        public sbyte m_chAction;
        public CSTRING m_acct;
        public CSTRING m_sOldAcct;
        public CSTRING m_sDescription;
        public CSTRING m_sGroupId;
        public int m_nFlags;
        public CSTRING m_sUser1;
        public CSTRING m_sUser2;
        public CSTRING m_sUser3;
        public CSTRING m_sUser4;
        public CSTRING m_sUser5;
        public double m_fEquity;
        public sbyte m_chInstrument;
        public double m_fMaxLoss;
        public double m_fMaxLossLite;
        public sbyte m_chMaxLossAction;
        public double m_fMinBal;
        public sbyte m_chMinBalAction;
        public int m_nStatus;
        public int m_nFlags2;
        public CSTRING m_sNotes;
        public int m_nGetBuyPower;
        public double m_fDayMulti;
        public double m_fNightMulti;
        public double m_fDayBuyPower;
        public double m_fDayBuyPowerLite;
        public double m_fNightBuyPower;
        public double m_fNightBuyPowerLite;
        public int m_nMaxOptionsPos;
        public double m_fExchSurplus;
        public int m_nFlags3;
        public int m_nFlags4;
        public sbyte m_chLmpAction;
        public int m_nLmpThreshold;
        public int m_nLmpPercent;
        public CSTRING m_saBaseCurrency;
        public double m_fMinSymPrice;
        public double m_fMaxSymPrice;
        public int m_nMaxOpenOrders;
        public int m_nMaxOpenOrdersLite;
        public int m_nMaxOpenQty;
        public double m_fDayFloatBp;
        public double m_fNightFloatBp;
        public double m_fMaxLossPct;
        public double m_fMaxLossPctLite;
        public int m_nMaxQty;
        public int m_nMaxOptionsQty;
        public double m_fMaxDollar;
        public double m_fMaxOptionsDollar;
        public double m_fAwayValue;
        public double m_fOptionsAwayValue;
        public int m_nAwayUnit;
        public int m_nOptionsAwayUnit;
        public int m_nMinAvgDailyVol;
        /// <summary>
        /// Unlike every other field here, this is a list. It holds CMarginTierItem nodes, the same
        /// item type as CMarginTierRplyMsg.m_MarginTiers, so it is built with
        /// NativeList.Add(&amp;m_MarginTiers, sizeof(CMarginTierItem)) and walked with
        /// NativeList.First and Next.
        /// </summary>
        [Items(typeof(CMarginTierItem))] public CItemList m_MarginTiers;
    }

    /// <summary>
    /// One bar of CChartRplyMsg's list. The CTIME and CSTRING members are stored inline, so the
    /// size of each item, and of each block NativeList.Add allocates for it, includes theirs.
    /// </summary>
    public unsafe struct CChartItem
    {
        public int m_nVolume;
        public double m_fHighPrice;
        public double m_fLowPrice;
        public double m_fInPrice;
        public double m_fOutPrice;
        public CTIME m_tm;
        public CSTRING m_sId;
        public int m_nRecordId;
    }

    public unsafe struct CChartRplyMsg
    {
        public CBaseMsg m_Base;
        public CSTRING m_sSym;
        public int m_nEntitlement;
        /// <summary>
        /// This is a CItemList of CChartItem nodes, walked in the order NativeList.Add appended
        /// them.
        /// </summary>
        [Items(typeof(CChartItem))] public CItemList m_pChartHash;
        /// <summary>
        /// An instance method of a struct cannot take a field's address directly, so the fixed
        /// statement pins the struct for that step. Called through a record pointer, the cursor set
        /// by NativeList.First lands in the record itself; called on a copied struct, it lands only
        /// in the copy, and a later GetNextChartItem on the original does not see it.
        /// </summary>
        public CChartItem* GetFirstChartItem() { fixed (CItemList* l = &m_pChartHash) return (CChartItem*)NativeList.First(l); }
        /// <summary>
        /// When m_pPos is null, as in a freshly zeroed record, NativeList.Next returns null instead
        /// of starting from the head. A walk must therefore begin with GetFirstChartItem.
        /// </summary>
        public CChartItem* GetNextChartItem() { fixed (CItemList* l = &m_pChartHash) return (CChartItem*)NativeList.Next(l); }
    }

    /// <summary>
    /// The time bounds are sent as CSTRING text rather than as CTIME values; the numeric fields
    /// next to them shape the request.
    /// </summary>
    public unsafe struct CChartRqstMsg
    {
        public CBaseMsg m_Base;
        public CSTRING m_sSym;
        public CSTRING m_sEndTime;
        public CSTRING m_sStartTime;
        public CSTRING m_sId;
        public sbyte m_chExch;
        public sbyte m_chRqstType;
        public int m_nRqstFields;
        public int m_nDuration;
        public int m_nGranularity;
        public int m_nInterval;
        public int m_nRecordId;
        public int m_nMinItems;
    }

    /// <summary>
    /// Unlike the other list replies, this record holds no CItemList. m_nDestCount is a plain
    /// stored int, not a count derived from a list.
    /// </summary>
    public unsafe struct CDestListRplyMsg
    {
        public CBaseMsg m_Base;
        public CSTRING m_sStation;
        public int m_DbsNo;
        public int m_nDestCount;
    }

    public unsafe struct CDestListRqstMsg
    {
        public CBaseMsg m_Base;
        public CSTRING m_sStation;
    }

    /// <summary>
    /// A record holding one int action and one CSTRING value after the header.
    /// </summary>
    public unsafe struct CGeneralMsg
    {
        public CBaseMsg m_Base;
        public int m_nAction;
        public CSTRING m_sValue;
    }

    /// <summary>
    /// This holds the process type, local host name, IP and port that CLoginMsg also carries, but
    /// with no password. Its text fields are CSTRING rather than 64-sbyte buffers, and the thread
    /// id is unsigned.
    /// </summary>
    public unsafe struct CIdentifyMsg
    {
        public CBaseMsg m_Base;
        public CSTRING m_pid;
        public int m_nProcessType;
        public CSTRING m_LocalHostName;
        public CSTRING m_LocalIp;
        public int m_nLocalPort;
        public uint m_dwThreadId;
    }

    public unsafe struct COrderListRqstMsg
    {
        public CBaseMsg m_Base;
        /// <summary>
        /// This is a fixed 64-sbyte buffer. NativeMsg.SetString(m_strStation, 64, s) stores at most
        /// 63 characters: a 70-character value keeps its first 63, and bytes 63 through 63 are
        /// zero. A null or empty string leaves all 64 bytes zero.
        /// </summary>
        public fixed sbyte m_strStation[64];
        public sbyte m_chRqstType;
        public int m_nRecordId;
        public int m_nRecordCnt;
    }

    /// <summary>
    /// After a leading m_chInstrument, the fields match CPositionMsg field for field and in the
    /// same order. The item has no CBaseMsg because it lives in CPositionRplyMsg's list rather than
    /// standing alone as a message.
    /// </summary>
    public unsafe struct CPositionItem
    {
        public sbyte m_chInstrument;
        public fixed sbyte m_strAcct[64];
        public fixed sbyte m_strSym[64];
        public int m_nSharesBot;
        public int m_nSharesSld;
        public int m_nTicketsBot;
        public int m_nTicketsSld;
        public double m_fDollarsBot;
        public double m_fDollarsSld;
        public double m_fReal;
        public double m_fPositionCost;
        public double m_fDayPositionCost;
        public int m_nRecordId;
        public int m_nOpeningPosition;
        public int m_nDayOpeningPos;
        public double m_fClosePrice;
        public int m_nSharesSldLong;
        public int m_nSharesSldShort;
        public int m_nTicketsSldLong;
        public int m_nTicketsSldShort;
        public double m_fDollarsSldLong;
        public double m_fDollarsSldShort;
        public int m_nLocate;
        public fixed sbyte m_strLocateBroker[64];
        public double m_fMarkToMkt;
        public double m_fMarginReq;
        public double m_fMarginRelease;
        public int m_nFlags;
    }

    /// <summary>
    /// A standalone position message: the CPositionItem fields without the instrument code,
    /// preceded by the header.
    /// </summary>
    public unsafe struct CPositionMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strAcct[64];
        public fixed sbyte m_strSym[64];
        public int m_nSharesBot;
        public int m_nSharesSld;
        public int m_nTicketsBot;
        public int m_nTicketsSld;
        public double m_fDollarsBot;
        public double m_fDollarsSld;
        public double m_fReal;
        public double m_fPositionCost;
        public double m_fDayPositionCost;
        public int m_nRecordId;
        public int m_nOpeningPosition;
        public int m_nDayOpeningPos;
        public double m_fClosePrice;
        public int m_nSharesSldLong;
        public int m_nSharesSldShort;
        public int m_nTicketsSldLong;
        public int m_nTicketsSldShort;
        public double m_fDollarsSldLong;
        public double m_fDollarsSldShort;
        public int m_nLocate;
        public fixed sbyte m_strLocateBroker[64];
        public double m_fMarkToMkt;
        public double m_fMarginReq;
        public double m_fMarginRelease;
        public int m_nFlags;
    }

    /// <summary>
    /// A position reply that carries its request fields inline, followed by a list of
    /// CPositionItem.
    /// </summary>
    public unsafe struct CPositionRplyMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
        public fixed sbyte m_strAcct[64];
        public fixed sbyte m_strSym[64];
        public sbyte m_chRqstType;
        public int m_nRqstRecordId;
        public int m_nRqstRecordCnt;
        public fixed sbyte m_strFileName[64];
        [Items(typeof(CPositionItem))] public CItemList m_PositionItems;
        /// <summary>
        /// This reads m_PositionItems.m_nCount, so it counts appended items and is 0 on an empty
        /// list.
        /// </summary>
        public int m_nPositionItemCount { get { return m_PositionItems.m_nCount; } }
        /// <summary>
        /// This resets m_PositionItems.m_pPos to the head. A call in the middle of a walk restarts
        /// that walk, because the list holds only one cursor.
        /// </summary>
        public CPositionItem* GetFirstPositionItem() { fixed (CItemList* l = &m_PositionItems) return (CPositionItem*)NativeList.First(l); }
        /// <summary>
        /// Each call advances the shared cursor by one node and returns null past the tail. Calling
        /// it again after that keeps returning null, because Next does not move a null cursor.
        /// </summary>
        public CPositionItem* GetNextPositionItem() { fixed (CItemList* l = &m_PositionItems) return (CPositionItem*)NativeList.Next(l); }
    }

    public unsafe struct CPositionRqstMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
        public fixed sbyte m_strAcct[64];
        public fixed sbyte m_strSym[64];
        public int m_nRecordId;
        public int m_nRecordCnt;
    }

    /// <summary>
    /// A quote item with inline 64-sbyte symbol and company-name buffers. It shares some price
    /// fields with CQuoteMsg but has no header and no volume or size fields.
    /// </summary>
    public unsafe struct CQuoteItem
    {
        public fixed sbyte m_strSym[64];
        public sbyte m_chExch;
        public double m_fLastPrice;
        public int m_nPriceDisplay;
        public int m_nAvgVolume;
        public double m_fBidPrice;
        public double m_fAskPrice;
        public double m_fHighPrice;
        public double m_fLowPrice;
        public double m_fOpenPrice;
        public double m_fClosePrice;
        public fixed sbyte m_strCompanyName[64];
    }

    /// <summary>
    /// A single quote sent as its own message. The three bit-field members that follow the sizes
    /// are held inline after them.
    /// </summary>
    public unsafe struct CQuoteMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strSym[64];
        public sbyte m_chExch;
        public double m_fLastPrice;
        public double m_fBidPrice;
        public double m_fAskPrice;
        public double m_fHighPrice;
        public double m_fLowPrice;
        public double m_fOpenPrice;
        public int m_nCumVolume;
        public int m_nLastSize;
        public int m_nPrePostLastSize;
        public fixed sbyte m_strUpdateTime[64];
        public int m_nEntitlement;
        public int m_nBidSize;
        public int m_nAskSize;
        public CQuoteValidFields1 m_bitValidFields1;
        public CQuoteValidFields2 m_bitValidFields2;
        public CQuoteFlags2 m_bitFlags2;
    }

    public unsafe struct CQuoteRplyMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strCompanyName[64];
        [Items(typeof(CQuoteItem))] public CItemList m_QuoteItems;
        /// <summary>
        /// This reads the same m_nCount that the count properties of the other replies read, but it
        /// is written as a method.
        /// </summary>
        public int GetQuoteItemCount() { return m_QuoteItems.m_nCount; }
        /// <summary>
        /// Only a first-item accessor exists here. To continue, call NativeList.Next on
        /// &amp;m_QuoteItems, which advances from the head position this call stored in the list.
        /// </summary>
        public CQuoteItem* GetFirstQuoteItem() { fixed (CItemList* l = &m_QuoteItems) return (CQuoteItem*)NativeList.First(l); }
    }

    public unsafe struct CQuoteRqstMsg
    {
        public CBaseMsg m_Base;
        public int m_nLevel;
        public int m_nRqstId;
        public bool m_bRegistering;
        public bool m_bSnapQuote;
        public sbyte m_chTimeSalesType;
        public sbyte m_chMarket;
        public int m_nFundamentalData;
        /// <summary>
        /// The symbols travel as a list of CQuoteSymItem nodes rather than inline buffers, so one
        /// request can name several. Each symbol is appended with NativeList.Add(&amp;m_Syms,
        /// sizeof(CQuoteSymItem)).
        /// </summary>
        [Items(typeof(CQuoteSymItem))] public CItemList m_Syms;
    }

    /// <summary>
    /// One entry of CRiskListRplyMsg's list, with three CSZ keys followed by limit and multiplier
    /// values.
    /// </summary>
    public unsafe struct CRiskItem
    {
        public CSZ m_acAcct;
        public CSZ m_acDestination;
        public CSZ m_acProduct;
        public sbyte m_chType;
        public double m_fMargin;
        public int m_nMarginAdj;
        public int m_nQtyLmt;
        public int m_nPosLmt;
        public double m_fDollarLmt;
        public double m_fDayMulti;
        public double m_fNightMulti;
        public double m_fPosCostLmt;
        public int m_nOpenOrderLmt;
    }

    public unsafe struct CRiskListRplyMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_acMasterAcct;
        /// <summary>
        /// NativeMsg.FirstRiskItem and NextRiskItem walk this list, casting each node's data to
        /// CRiskItem*.
        /// </summary>
        [Items(typeof(CRiskItem))] public CItemList m_RiskItems;
        /// <summary>
        /// Derived from the list count, so it is 0 on a reply that has no risk items appended.
        /// </summary>
        public int m_nRiskAcctCount { get { return m_RiskItems.m_nCount; } }
    }

    /// <summary>
    /// The request names a station and a master account as two inline CSZ values.
    /// </summary>
    public unsafe struct CRiskListRqstMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_acStation;
        public CSZ m_acMasterAcct;
    }

    /// <summary>
    /// This item type is shared by three lists: CRoutingRplyMsg.m_RoutingItems, each CStationItem's
    /// own m_RoutingItems, and CStationMaintRqstMsg.m_RoutingItems. A routing node's data casts to
    /// CRoutingItem* the same way in all three.
    /// </summary>
    public unsafe struct CRoutingItem
    {
        public CSZ m_acDestination;
        public CSZ m_acGiveup;
        public sbyte m_chInstrument;
    }

    public unsafe struct CRoutingRplyMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_acAcct;
        /// <summary>
        /// NativeMsg.FirstRoutingItem and NextRoutingItem walk this list through its own m_pPos.
        /// </summary>
        [Items(typeof(CRoutingItem))] public CItemList m_RoutingItems;
        /// <summary>
        /// Counts the nodes appended to m_RoutingItems.
        /// </summary>
        public int m_nRoutingCount { get { return m_RoutingItems.m_nCount; } }
    }

    public unsafe struct CRoutingRqstMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_acAcct;
    }

    /// <summary>
    /// A station's configuration: feature words, limits and contact text. The quote entitlement
    /// bits follow as two inline ints.
    /// </summary>
    public unsafe struct CStationConfigMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_acStation;
        public int m_nFeatures;
        public int m_nFeatures2;
        public int m_nFeature3;
        public int m_nFeatures4;
        public int m_nFeatures5;
        public int m_nFeatures6;
        public int m_nFeatures7;
        public int m_nFeatures8;
        public bool m_bChart;
        public int m_nEqQtyLmt;
        public double m_nEqDollarLmt;
        public int m_nSymbolLimit;
        public int m_nRegionFlags;
        public sbyte m_chLiteMode;
        public int m_nSymbolLimitLite;
        public int m_nMaxWndPerType;
        public CSZ m_acExpireDateScanner;
        public sbyte m_chTaxCode;
        public CSZ m_acName;
        public CSZ m_acEmail;
        public CSZ m_acCity;
        public CSZ m_acState;
        public CSZ m_acCountry;
        /// <summary>Quote entitlement words: bit n of word n / 32 for QuoteEntitlements member n.</summary>
        public fixed int m_QuoteEntitlements[2];
    }

    /// <summary>
    /// One station in CStationListRplyMsg's list, carrying a nested routing list of its own.
    /// </summary>
    public unsafe struct CStationItem
    {
        public CSZ m_acStation;
        public CSZ m_acDesc;
        public sbyte m_chStationType;
        public bool m_bAllowAcctMaint;
        public CSZ m_acPassword;
        public int m_nShareMultiplier;
        public double m_nDollarMultiplier;
        public int m_nStatus;
        public sbyte m_chLiteMode;
        public int m_nLevel1FilterMask;
        public int m_nLevel2FilterMask;
        public int m_nLevel3FilterMask;
        public int m_nLevel4FilterMask;
        public int m_nFeatures;
        public int m_nFeatures2;
        public int m_nFeatures3;
        public int m_nFeatures4;
        public int m_nFeatures5;
        public int m_nFeatures6;
        public int m_nFeatures7;
        public int m_nFeatures8;
        public bool m_bChart;
        public bool m_bLoggedIn;
        public CSZ m_acExpireDate;
        public CSZ m_acExpireDateLite;
        public CSZ m_acExpireDateScanner;
        public CSZ m_acNotes;
        public int m_nSymbolLimit;
        public int m_nSymbolLimitLite;
        public CSZ m_acFirm;
        public CSZ m_acFirm2;
        public CSZ m_acFirm3;
        public CSZ m_acFirm4;
        public CSZ m_acFirm5;
        public CSZ m_acLargetrId;
        public int m_nMaxWndPerType;
        public sbyte m_chTaxCode;
        public CSZ m_acName;
        public CSZ m_acEmail;
        public CSZ m_acCity;
        public CSZ m_acState;
        public CSZ m_acCountry;
        public int m_nRegionFlags;
        public CSZ m_acUser1;
        public CSZ m_acUser2;
        public CSZ m_acUser3;
        public CSZ m_acUser4;
        public CSZ m_acUser5;
        /// <summary>
        /// This is a list nested inside an item. The station item sits inside one list node's
        /// block, while each of its routing entries is a separate NativeList.Add allocation linked
        /// from this field.
        /// </summary>
        [Items(typeof(CRoutingItem))] public CItemList m_RoutingItems;
        /// <summary>
        /// This returns the head node, not the cursor, and is null when the station has no routes.
        /// A caller walking from it follows each node's next pointer and casts its data to
        /// CRoutingItem*. Such a walk leaves m_RoutingItems.m_pPos untouched.
        /// </summary>
        public __POSITION* m_pos { get { return m_RoutingItems.m_pHead; } }
    }

    /// <summary>
    /// A reply that is only a header and a list of CStationItem.
    /// </summary>
    public unsafe struct CStationListRplyMsg
    {
        public CBaseMsg m_Base;
        /// <summary>
        /// NativeMsg.FirstStationItem and NextStationItem walk this list.
        /// </summary>
        [Items(typeof(CStationItem))] public CItemList m_StationItems;
        /// <summary>
        /// Counts the stations appended, and is 0 when the list is empty.
        /// </summary>
        public int m_nStationCount { get { return m_StationItems.m_nCount; } }
    }

    public unsafe struct CStationMaintRqstMsg
    {
        public CBaseMsg m_Base;
        public sbyte m_chAction;
        public CSZ m_achStation;
        public CSZ m_achDescription;
        public CSZ m_achServerId;
        public sbyte m_chTraderType;
        public sbyte m_chStationType;
        public bool m_bAllowAcctMaint;
        public CSZ m_achPassword;
        public int m_nShareLimit;
        public double m_fDollarLimit;
        public int m_nStatus;
        public sbyte m_chLiteMode;
        /// <summary>
        /// Four inline mask words, separate from the two m_QuoteEntitlements words near the end of
        /// the record.
        /// </summary>
        public fixed int m_QuoteEntitlementMasks[4];
        public int m_nFeatures;
        public int m_nFeatures2;
        public int m_nFeatures3;
        public int m_nFeatures4;
        public int m_nFeatures5;
        public int m_nFeatures6;
        public int m_nFeatures7;
        public int m_nFeatures8;
        public bool m_bChart;
        public CSZ m_achExpireDate;
        public CSZ m_achExpireDateLite;
        public CSZ m_achExpireDateScanner;
        public bool m_bNoAcct;
        public bool m_bNoStation;
        public bool m_bNoDest;
        public bool m_bNoComm;
        public bool m_bNoLoginServer;
        public int m_nFieldMask;
        /// <summary>
        /// Eight mask words, as many as there are m_nFeatures words above.
        /// </summary>
        public int m_nFeaturesMask;
        public int m_nFeaturesMask2;
        public int m_nFeaturesMask3;
        public int m_nFeaturesMask4;
        public int m_nFeaturesMask5;
        public int m_nFeaturesMask6;
        public int m_nFeaturesMask7;
        public int m_nFeaturesMask8;
        public CSZ m_achNotes;
        public int m_nSymbolLimit;
        public int m_nSymbolLimitLite;
        public CSZ m_achFirm;
        public CSZ m_achFirm2;
        public CSZ m_achFirm3;
        public CSZ m_achFirm4;
        public CSZ m_achFirm5;
        public CSZ m_achLargeTraderId;
        public int m_nMaxWndPerType;
        public sbyte m_chTaxCode;
        public CSZ m_achName;
        public CSZ m_achEmail;
        public CSZ m_achCity;
        public CSZ m_achState;
        public CSZ m_achCountry;
        public int m_nRegionFlags;
        public int m_nRegionFlagsMask;
        public CSZ m_achUser1;
        public CSZ m_achUser2;
        public CSZ m_achUser3;
        public CSZ m_achUser4;
        public CSZ m_achUser5;
        // what StationUpdateMsg keeps outside its record: the entitlement words, the account,
        // station and commission names and the routing list
        public fixed int m_QuoteEntitlements[2];
        /// <summary>
        /// Three name lists share the CNameItem item type, so each node's data casts to CNameItem*
        /// in the same way whichever list it belongs to.
        /// </summary>
        [Items(typeof(CNameItem))] public CItemList m_AcctNames;
        [Items(typeof(CNameItem))] public CItemList m_StationNames;
        [Items(typeof(CNameItem))] public CItemList m_CommNames;
        [Items(typeof(CRoutingItem))] public CItemList m_RoutingItems;
    }

    /// <summary>
    /// This is one node's data in CTradeListRplyMsg.m_TradeUpdateItems, reached through
    /// NativeMsg.FirstTradeUpdateItem and NextTradeUpdateItem. Its text fields are CSZ, whereas
    /// COrderUpdateItem uses fixed 64-sbyte buffers.
    /// </summary>
    public unsafe struct CTradeUpdateItem
    {
        public sbyte m_chInstrument;
        public CSZ m_achStation;
        public CSZ m_achAcct;
        public int m_nSeqNo;
        public CSZ m_achClOrdId;
        public CSZ m_achExchClOrdId;
        public CSZ m_achExchOrderId;
        public CSZ m_achExchOrderId2;
        public CSZ m_achExchExecId;
        public sbyte m_chSide;
        public int m_nQty;
        public int m_nLvsQty;
        public CSZ m_achSym;
        public double m_fExecPrice;
        public double m_fLmtPrice;
        public double m_fStpPrice;
        public int m_nPriceType;
        public sbyte m_chTif;
        public int m_nTifSeconds;
        public CSZ m_achGoodTilDate;
        public CSZ m_achExecInst;
        public sbyte m_chAcctType;
        public CSZ m_achDest;
        public CSZ m_achExecBroker;
        public CSZ m_achSpecialist;
        public CSZ m_achContra;
        public sbyte m_chSource;
        public bool m_bPossDupe;
        public CSZ m_achOrderTime;
        public CSZ m_achTradeTime;
        public CSZ m_achUpdateTime;
        public int m_nOrderRecordId;
        public int m_nRecordId;
        public bool m_bClear;
        public bool m_bEcnFee;
        public sbyte m_chBillNoBill;
        public int m_nFlags;
        public int m_nUserData;
        public double m_fDiscretion;
        public double m_fPegDiff;
        public sbyte m_chCommType;
        public double m_fCommRate;
        public CSZ m_achCommName;
        public bool m_bCoverPos;
        public int m_nCoverQty;
        public CSZ m_achOrderCreator;
        public sbyte m_chLiquidity;
        public CSZ m_achNativeLiq;
        public CSZ m_achEcnFlag;
        public double m_fEcnFee;
        public CSZ m_achBatchId;
        public CSZ m_achStrategy;
        public int m_nAllocId;
        public CSZ m_achAcronym;
        public int m_nFlags2;
        public CSZ m_achLocateBroker;
        public CSZ m_achGiveup;
        public CSZ m_achBasketName;
        public int m_nBasketRecordId;
        public CSZ m_achUser1;
        public CSZ m_achUser2;
        public CSZ m_achUser3;
        public CSZ m_achUser4;
        public CSZ m_achUser5;
        public CSZ m_achLastMkt;
        public CSZ m_achUnderlying;
        public CSZ m_achMaturity;
        public double m_fStrikePrice;
        public sbyte m_chOpenClose;
        public sbyte m_chPutCall;
        public sbyte m_chCoverUncover;
        public CSZ m_achSpreadId;
        public CSZ m_achCurrency;
        public CSZ m_achSettCurrency;
        public CSZ m_achFutSettDate;
        public double m_fSettCurrAmt;
    }

    public unsafe struct CTradeListRplyMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_achStation;
        public CSZ m_achAcct;
        public CSZ m_achSym;
        public CSZ m_achDate;
        public sbyte m_chRqstType;
        public int m_nRqstRecordId;
        public int m_nRqstRecordCnt;
        public int m_nDbsNo;
        /// <summary>
        /// The trade items are walked through this list's single cursor. Restarting with
        /// FirstTradeUpdateItem sends it back to the head.
        /// </summary>
        [Items(typeof(CTradeUpdateItem))] public CItemList m_TradeUpdateItems;
        /// <summary>
        /// Derived from m_TradeUpdateItems.m_nCount, the number of NativeList.Add calls made on
        /// that list.
        /// </summary>
        public int m_cRecordCnt { get { return m_TradeUpdateItems.m_nCount; } }
    }

    /// <summary>
    /// The request names station, account, symbol and date as CSZ values, then selects records with
    /// the request type, record id and count.
    /// </summary>
    public unsafe struct CTradeListRqstMsg
    {
        public CBaseMsg m_Base;
        public CSZ m_szStation;
        public CSZ m_szAcct;
        public CSZ m_szSym;
        public CSZ m_szDate;
        public bool m_bPriorTradingDate;
        public sbyte m_chRqstType;
        public int m_nRecordId;
        public int m_nRecordCnt;
    }
}

namespace IntStimath
{
    /// <summary>
    /// A login record whose text fields are all fixed 64-sbyte buffers. SetString keeps 63
    /// characters of each plus a zero.
    /// </summary>
    public unsafe struct CLoginMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strPid[64];
        public fixed sbyte m_strPassword[64];
        public int m_nProcessType;
        public fixed sbyte m_strLocalHostName[64];
        public fixed sbyte m_strLocalIp[64];
        public int m_nLocalPort;
        /// <summary>
        /// These flags are declared as byte rather than bool and carry 0 or nonzero, the way
        /// CBaseMsgMethods.IsRejectReason tests m_bReject against 0.
        /// </summary>
        public byte m_bReplaceLogin;
        public sbyte m_chStationType;
        public byte m_bAllowAcctMaint;
        public fixed sbyte m_strServerTime[64];
        public fixed sbyte m_strPriorTradingDate[64];
        public fixed sbyte m_strLicenseWarning[64];
        public fixed sbyte m_strMarketOpenTime[64];
        public fixed sbyte m_strMarketCloseTime[64];
        public int m_nFlags;
        public int m_nFlags2;
        public fixed sbyte m_strText[64];
        public fixed sbyte m_strSettlementDate[64];
        public int m_nFeatures;
        public int m_nFeatures2;
        public int m_nFeatures3;
        public int m_nFeatures4;
    }

    /// <summary>
    /// The header plus a single station buffer.
    /// </summary>
    public unsafe struct CLogoutMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
    }

    public unsafe struct CMarginTierRplyMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
        /// <summary>
        /// A list of CMarginTierItem, the same item type as CAcctMaintRqstMsg.m_MarginTiers.
        /// </summary>
        [Items(typeof(CMarginTierItem))] public CItemList m_MarginTiers;
    }

    /// <summary>
    /// The request carries only a station buffer after the header.
    /// </summary>
    public unsafe struct CMarginTierRqstMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
    }

    /// <summary>
    /// This item has 37 text fields of 64 sbytes each, which is 2368 bytes of text before any
    /// numeric field. NativeList.Add zeroes all of it for every item it appends.
    /// ElledorMessage.GetFirstOrderUpdateItem and GetNextOrderUpdateItem walk these items.
    /// </summary>
    public unsafe struct COrderUpdateItem
    {
        public sbyte m_chInstrument;
        public fixed sbyte m_strStation[64];
        public fixed sbyte m_strAcct[64];
        public int m_nSeqNo;
        public fixed sbyte m_strClOrdId[64];
        public fixed sbyte m_strExchClOrdId[64];
        public fixed sbyte m_strExchOrderId[64];
        public fixed sbyte m_strExchOrderId2[64];
        public sbyte m_chSide;
        public int m_nQty;
        public int m_nMinQty;
        public int m_nLvsQty;
        public int m_nDisplay;
        public int m_nRefreshQty;
        public fixed sbyte m_strSym[64];
        public sbyte m_chListingExch;
        public double m_fLmtPrice;
        public double m_fStpPrice;
        public int m_nPriceType;
        public double m_fUrStpdPrice;
        public sbyte m_chTif;
        public int m_nTifSeconds;
        public fixed sbyte m_strExecInst[64];
        public fixed sbyte m_strDest[64];
        public fixed sbyte m_strExecBroker[64];
        public int m_nStatus;
        public int m_nCumExecQty;
        public double m_fAvgExecPrice;
        public fixed sbyte m_strOrderTime[64];
        public fixed sbyte m_strUpdateTime[64];
        public sbyte m_chSource;
        public int m_nRecordId;
        public sbyte m_chMsgConfirm;
        public int m_nFlags;
        public int m_nFlags2;
        public int m_nUserData;
        public double m_fDiscretion;
        public double m_fPegDiff;
        public fixed sbyte m_strTempId[64];
        public fixed sbyte m_strCommName[64];
        public fixed sbyte m_strOrderCreator[64];
        public fixed sbyte m_strGoodTilDate[64];
        public fixed sbyte m_strBatchId[64];
        public int m_nParentRecordId;
        public int m_nAllocId;
        public fixed sbyte m_strUser[64];
        public double m_fTrailAmt;
        public double m_fTrailInc;
        public int m_nTrailId;
        public double m_fTriggerPrice;
        public fixed sbyte m_strLocateBroker[64];
        public fixed sbyte m_strOrderRcvdTime[64];
        public fixed sbyte m_strGiveup[64];
        public fixed sbyte m_strBasketName[64];
        public int m_nBasketRecordId;
        public double m_fSnapLast;
        public double m_fSnapBid;
        public double m_fSnapAsk;
        public double m_fReal;
        public fixed sbyte m_strBoAcct[64];
        public int m_nOcoId;
        public fixed sbyte m_strSenderPid[64];
        public int m_nOfferQty;
        public double m_fOfferPrice;
        public fixed sbyte m_strStrategy[64];
        public fixed sbyte m_strStartTime[64];
        public fixed sbyte m_strEndTime[64];
        public int m_nDuration;
        public int m_nMaxPctVolume;
        public int m_nMinPctVolume;
        public int m_nExecAggression;
        public double m_fPctPerSlice;
        public int m_nPingInterval;
        public int m_nRefreshInterval;
        public double m_fPremium;
        public double m_fRatio;
        public double m_fCashComponent;
        public fixed sbyte m_strPairId[64];
        public int m_nIgnorePrintsSize;
        public int m_nIgnorePrintsPct;
        public int m_nPriceTolerance;
        public double m_fTilt;
        public int m_nQtyToleranceSize;
        public int m_nMarketStructure;
        public int m_nOrderCompletion;
        public int m_nAuction;
        public double m_fTargetPctVolume;
        public double m_fTargetPrice;
        public fixed sbyte m_strPriceType[64];
        public double m_fReactPrice;
        public int m_nQtyTolerancePct;
        public fixed sbyte m_strSorPreference[64];
        public double m_fMaxHighPctDeviation;
        public double m_fMaxLowPctDeviation;
        public double m_fExecPriceLmt;
        public double m_fAvgPriceLmt;
        /// <summary>
        /// These four flags are byte, 0 or nonzero, like the flags in CLoginMsg.
        /// </summary>
        public byte m_bMoo;
        public byte m_bMoc;
        public byte m_bOpportunisticTrade;
        public byte m_bTakeLiquidity;
        public int m_nSizeLow;
        public int m_nSizeMax;
        public fixed sbyte m_strRiskFactor[64];
        public fixed sbyte m_strUnderlying[64];
        public fixed sbyte m_strMaturity[64];
        public double m_fStrikePrice;
        public sbyte m_chOpenClose;
        public sbyte m_chPutCall;
        public sbyte m_chCoverUncover;
        public int m_nRatioQty;
        public fixed sbyte m_strSpreadId[64];
        public fixed sbyte m_strCurrency[64];
        public fixed sbyte m_strSettCurrency[64];
        public fixed sbyte m_strFutSettDate[64];
    }

    public unsafe struct COrderListRplyMsg
    {
        public CBaseMsg m_Base;
        public fixed sbyte m_strStation[64];
        public sbyte m_chRqstType;
        public int m_nRqstRecordId;
        public int m_nRqstRecordCnt;
        public fixed sbyte m_strFileName[64];
        public int m_nDbsNo;
        /// <summary>
        /// ElledorMessage.GetFirstOrderUpdateItem resets this list's cursor, and
        /// GetNextOrderUpdateItem advances it, returning null past the last item.
        /// </summary>
        [Items(typeof(COrderUpdateItem))] public CItemList m_OrderUpdateItems;
        /// <summary>
        /// Counts the appended order items, so it is 0 for a reply built with no items.
        /// </summary>
        public int m_nOrderUpdateItemCount { get { return m_OrderUpdateItems.m_nCount; } }
    }
}

