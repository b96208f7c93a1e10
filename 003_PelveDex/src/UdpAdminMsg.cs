/*
 * Declares int-backed enumerations used as numeric codes: bit-index sets for account, login,
 * order, position, trader and region flags, status values, message type and reject reason codes,
 * process types and quote entitlements. Every value is assigned explicitly, so declaration order
 * never changes a value. Most sets bracket their members with a FIRST alias equal to 0 and a LAST
 * member one past the highest real value. A loop from FIRST while below LAST therefore visits each
 * value under LAST once.
 */
namespace PelveDex
{
    /// <summary>
    /// Values 0 through 30 are distinct positions in a 32-bit int, so each member can serve as a
    /// bit index: AF_POS_LMT = 20 gives mask 1 &lt;&lt; 20 = 0x100000. There is no [Flags]
    /// attribute and the values are indices, not masks, so OR-ing members does not combine flags:
    /// AF_NO_SNET_SHORT | AF_USE_ORDERS_FOR_SSE is 1 | 2 = 3, which is AF_USE_ORDERS_FOR_EXP_LMT.
    /// </summary>
    public enum AcctFlags : int
    {
        /// <summary>
        /// One past AF_BP_CONTROL = 30, the highest real member, so there are 31 real flags.
        /// </summary>
        AF_LAST = 31,
        AF_BP_CONTROL = 30,
        AF_ALLOC_TRADES_IN_POS = 29,
        AF_ALLOW_LOAD_DBP = 28,
        AF_EXP_LMT_WITH_OPV = 27,
        AF_ALLOW_ODD_LOT_DEC_POS = 26,
        AF_ALLOW_ODD_LOT_INC_POS = 25,
        AF_USE_UNREAL_FOR_MIN_BALANCE = 24,
        AF_MIN_BALANCE_CONTROL = 23,
        AF_ALLOW_LOAD_MAX_LOSS = 22,
        AF_SIZE_LMT = 21,
        AF_POS_LMT = 20,
        AF_USE_UNREAL_FOR_PL = 19,
        AF_PL_CONTROL = 18,
        AF_USE_UNREAL_FOR_MARGIN = 17,
        AF_USE_REAL_FOR_MARGIN = 16,
        AF_USE_ORDERS_FOR_MARGIN = 15,
        AF_MARGIN_CONTROL = 14,
        AF_ALLOW_SSHRT_EXEMPT = 13,
        AF_MUST_LOCATE_SECURITY = 12,
        AF_ALLOW_LOAD_CONVERSION = 11,
        AF_SLIP_FEE = 10,
        AF_ODD_LOT_RULE = 9,
        AF_BILL_NOBILL_FEE = 8,
        AF_ALLOW_LOAD_EXP_LMT = 7,
        AF_ALLOW_LOAD_OPG_POS = 6,
        AF_ALLOW_PARTIAL_REJECT = 5,
        AF_MULTI_SELL_WHEN_COVER = 4,
        AF_USE_ORDERS_FOR_EXP_LMT = 3,
        AF_USE_ORDERS_FOR_SSE = 2,
        AF_NO_SNET_SHORT = 1,
        AF_AUTO_SELL_TO_SHORT = 0,
        /// <summary>
        /// Shares value 0 with AF_AUTO_SELL_TO_SHORT; for duplicate values Enum.ToString and
        /// Enum.GetName may return either name, so compare values rather than names.
        /// </summary>
        AF_FIRST = 0,
    }

    /// <summary>
    /// Same layout as AcctFlags: real members 0 through 30, each a bit index, with AF2_LAST = 31 as
    /// the exclusive bound; AF2_ENABLE_PER_ORDER_PL = 17 corresponds to mask 1 &lt;&lt; 17 =
    /// 0x20000.
    /// </summary>
    public enum AcctFlags2 : int
    {
        AF2_LAST = 31,
        AF2_ALLOW_LOCATE_STOCK = 30,
        AF2_OATS_MATCH_GIVEUP = 29,
        AF2_DOUBLE_OATS = 28,
        AF2_CXL_LONGS_IF_SHORT = 27,
        AF2_CONT_AND_CXL_SELLS = 26,
        AF2_CXL_SHORTS_IF_LONG = 25,
        AF2_ALLOW_ODDLOT_COVER_RESULTS = 24,
        AF2_ENFORCE_ODD_MIXED_LOT_POS_RULES = 23,
        AF2_CONT_AND_CXL_SHORTS = 22,
        AF2_FORWARD_DESK_CXLS = 21,
        AF2_USE_UNREAL_FOR_LMP = 20,
        AF2_LMP_CONTROL = 19,
        AF2_ALLOW_SIMUL_BUY_SELL_OPTIONS_DIFF_DEST = 18,
        AF2_ENABLE_PER_ORDER_PL = 17,
        AF2_ALLOW_MIXED_LOT_DEC_POS_ECN = 16,
        AF2_ALLOW_MIXED_LOT_INC_POS_ECN = 15,
        AF2_ALLOW_MIXED_LOT_DEC_POS = 14,
        AF2_ALLOW_MIXED_LOT_INC_POS = 13,
        AF2_ALLOW_LOAD_EXCH_SURPLUS = 12,
        AF2_ALLOW_UNBUNDLING_ORDERS = 11,
        AF2_ENFORCE_AMEX_15_SEC_RULE_OPTIONS = 10,
        AF2_ALLOW_OPEN_CLOSE_SEL_OPTIONS = 9,
        AF2_ALLOW_SIMUL_BUY_SELL_OPTIONS = 8,
        AF2_ALLOW_LOAD_OPG_POS_OPTIONS = 7,
        AF2_ALLOW_SELL_TO_OPEN_OPTIONS = 6,
        AF2_ALLOW_ODD_LOT_DEC_POS_ECN = 5,
        AF2_ALLOW_ODD_LOT_INC_POS_ECN = 4,
        AF2_BS_MARGIN_EQUITY = 3,
        AF2_ALLOW_LOAD_MULTI = 2,
        AF2_ALLOW_LOAD_EQUITY = 1,
        AF2_ALLOW_LOAD_NET_LIQ = 0,
        /// <summary>
        /// Alias of AF2_ALLOW_LOAD_NET_LIQ; both are 0, with the same name ambiguity as AF_FIRST.
        /// </summary>
        AF2_FIRST = 0,
    }

    /// <summary>
    /// Only 25 real members, 0 through 24, with AF3_LAST = 25 as the exclusive bound, so the
    /// highest mask any member yields is 1 &lt;&lt; 24 = 0x1000000.
    /// </summary>
    public enum AcctFlags3 : int
    {
        AF3_LAST = 25,
        AF3_ALLOW_LOAD_MAINT_EXCESS = 24,
        AF3_OC_ENF_SPLIT_OPTIONS = 23,
        AF3_OC_ENF_STRICT_OPTIONS = 22,
        AF3_OC_ENF_PASSIVE_OPTIONS = 21,
        AF3_USE_ORDERS_FOR_OC_ENF_OPTIONS = 20,
        AF3_DESK_PARENT_IN_POS = 19,
        AF3_ALLOW_SIMUL_BUY_SELL_OPTIONS_DIFF_DEST_PRICE = 18,
        AF3_ALLOW_SIMUL_BUY_SELL_OPTIONS_DIFF_PRICE = 17,
        AF3_ETB_SYMBOL_ONLY = 16,
        AF3_POS_MARKING_BY_MPID = 15,
        AF3_LITE_MODE = 14,
        AF3_MAX_LOSS_PCT_LITE = 13,
        AF3_ENABLE_DUPE_ORDER_CHECK = 12,
        AF3_DEDUCT_OPG_POS_FROM_BP = 11,
        AF3_MAX_LOSS_PCT = 10,
        AF3_ALLOW_LOAD_FLOAT_BP = 9,
        AF3_FLOAT_BP = 8,
        AF3_CXL_RESTING_WASH_ORDERS = 7,
        AF3_CANADIAN_MARGIN_CONTROL = 6,
        AF3_EXCH_REJECT_WASH_TRADES = 5,
        AF3_ENABLE_LEVERAGED_ETF_MARGIN = 4,
        AF3_TO_BE_DELETED = 3,
        AF3_ETB_SHORT_ONLY = 2,
        AF3_ALLOW_WASH_TRADES = 1,
        AF3_USE_ORDERS_FOR_SYM_CTRL = 0,
        /// <summary>
        /// Alias of AF3_USE_ORDERS_FOR_SYM_CTRL at 0.
        /// </summary>
        AF3_FIRST = 0,
    }

    /// <summary>
    /// Plain status codes, not bit indices. ENABLED is 0, so default(AcctStatus), including any
    /// uninitialized field, reads as ENABLED.
    /// </summary>
    public enum AcctStatus : int
    {
        COVER_ONLY = 2,
        DISABLED = 1,
        ENABLED = 0,
    }

    /// <summary>
    /// Nine real members at 0 through 8, with LIF_LAST = 9 as the exclusive bound and LIF_FIRST
    /// aliasing LIF_ESIGNAL at 0; the highest mask, for LIF_WEB, is 1 &lt;&lt; 8 = 0x100.
    /// </summary>
    public enum LoginFlagsNet : int
    {
        LIF_LAST = 9,
        LIF_WEB = 8,
        LIF_SUPPORT_LITE_MODE = 7,
        LIF_EDIT_PASSWORD = 6,
        LIF_SERVER_LIST = 5,
        LIF_FIX_API = 4,
        LIF_PING_LIST = 3,
        LIF_NEW_PASSWORD = 2,
        LIF_ELITE = 1,
        LIF_ESIGNAL = 0,
        LIF_FIRST = 0,
    }

    /// <summary>
    /// Reject reason codes 0 through 41, one member per value, with rejectLast = 42 as the
    /// exclusive bound and no FIRST alias.
    /// </summary>
    public enum MsgRejectReasonsNet : int
    {
        rejectLast = 42,
        rejectCritical = 41,
        rejectMaxFailedLogins = 40,
        rejectStaleOrder = 39,
        rejectEasyToBorrowOnly = 38,
        rejectNx30SecRule = 37,
        rejectMocMktImb = 36,
        rejectBulletNotRequired = 35,
        rejectNxRules = 34,
        rejectInvalidSym = 33,
        rejectDupeLogin = 32,
        rejectVersion = 31,
        rejectHardToBorrow = 30,
        rejectTltcMoc = 29,
        rejectPosTradingLmt = 28,
        rejectDupeStation = 27,
        rejectInvalidGroupId = 26,
        rejectDupeAcct = 25,
        rejectNotSupported = 24,
        rejectTenSecRule = 23,
        rejectBuyingPower = 22,
        rejectDollarLimit = 21,
        rejectShareLimit = 20,
        rejectTltc = 19,
        rejectInvalidQty = 18,
        rejectInvalidSeqNo = 17,
        rejectNoChange = 16,
        rejectDupeSeqNo = 15,
        rejectError = 14,
        rejectInvalidDest = 13,
        rejectInvalidAcct = 12,
        rejectNoSeqNoAvailable = 11,
        rejectDupeClOrdId = 10,
        rejectCannotCreate = 9,
        rejectOrderClosed = 8,
        rejectPendingReplace = 7,
        rejectPendingCancel = 6,
        rejectCannotRoute = 5,
        rejectNotFound = 4,
        rejectAccessDenied = 3,
        rejectInvalidPassword = 2,
        rejectUnknownPid = 1,
        /// <summary>
        /// rejectUnknown is 0, so default(MsgRejectReasonsNet) reads as rejectUnknown.
        /// </summary>
        rejectUnknown = 0,
    }

    /// <summary>
    /// Message type codes 0 through 186, each value used once, with typeLast = 187 as the exclusive
    /// bound. Members are declared in two descending runs: 30 down to 0, then 187 down to 31.
    /// Because every value is explicit, that order has no effect, and Enum.GetValues returns them
    /// sorted by value, not in declaration order.
    /// </summary>
    public enum MsgTypesNet : int
    {
        typeStationListRqstMsg = 30,
        typeDestListRplyMsg = 29,
        typeDestListRqstMsg = 28,
        typeLogListRplyMsg = 27,
        typeLogListRqstMsg = 26,
        typeLogMsg = 25,
        typeTradeListRplyMsg = 24,
        /// <summary>
        /// Request and reply codes sit next to each other here: typeTradeListRqstMsg = 23 is
        /// followed by typeTradeListRplyMsg = 24.
        /// </summary>
        typeTradeListRqstMsg = 23,
        typeOrderListRplyMsg = 22,
        typeOrderListRqstMsg = 21,
        typeTradeUpdateMsg = 20,
        typeOrderUpdateMsg = 19,
        typeAcctListRplyMsg = 18,
        typeAcctListRqstMsg = 17,
        typeQuoteStatusMsg = 16,
        typeQuoteRplyMsg = 15,
        typeQuoteRqstMsg = 14,
        typeQuoteMsg = 13,
        typeCryptKeyMsg = 12,
        typeExchMsg = 11,
        typeSymInfoRplyMsg = 10,
        typeSymInfoRqstMsg = 9,
        typeRegistrationTableMsg = 8,
        typeUdpAdminMsg = 7,
        typeOrderMsg = 6,
        typeIdentifyMsg = 5,
        typeLogoutMsg = 4,
        typeRegisterMsg = 3,
        typeLoginMsg = 2,
        typePingMsg = 1,
        /// <summary>
        /// typeUnknown is 0, the default for any uninitialized MsgTypesNet value.
        /// </summary>
        typeUnknown = 0,
        typeLast = 187,
        typeScannerMsg = 186,
        typeQuote2Msg = 185,
        typeBookSnapUpdateMsg = 184,
        typeBookSnapRplyMsg = 183,
        typeBookSnapRqstMsg = 182,
        typeBovespaAlertMsg = 181,
        typeBovespaMdxListRplyMsg = 180,
        typeBovespaMdxListRqstMsg = 179,
        typeBookOfBrokersRplyMsg = 178,
        typeBookOfBrokersRqstMsg = 177,
        typeEtbInfoRplyMsg = 176,
        typeEtbInfoRqstMsg = 175,
        typeLeveragedEtfMsg = 174,
        typeMarginTierRplyMsg = 173,
        typeMarginTierRqstMsg = 172,
        typeLogEntryMsg = 171,
        typeCompressionMsg = 170,
        typeOcoMaintRplyMsg = 169,
        typeOcoMaintRqstMsg = 168,
        typeNasdaqAlertMsg = 167,
        typeNasdaqMdxListRplyMsg = 166,
        typeNasdaqMdxListRqstMsg = 165,
        typeOrderEventMsg = 164,
        typeConnectInfoMsg = 163,
        typeLoadInfoMsg = 162,
        typeStationEventGroupMsg = 161,
        typeAcctEventGroupMsg = 160,
        typeStationServiceGroupMsg = 159,
        typeAcctServiceGroupMsg = 158,
        typeBasketOrderListRplyMsg = 157,
        typeBasketOrderListRqstMsg = 156,
        typeBasketListRplyMsg = 155,
        typeBasketListRqstMsg = 154,
        typeBasketUpdateMsg = 153,
        typeBasketOrderMsg = 152,
        typeInterestRateMaintRplyMsg = 151,
        typeInterestRateMaintRqstMsg = 150,
        typeInterestRateRplyMsg = 149,
        typeInterestRateRqstMsg = 148,
        typeForexTradeUpdateMsg = 147,
        typeForexOrderUpdateMsg = 146,
        typeOptionsTradeUpdateMsg = 145,
        typeOptionsOrderUpdateMsg = 144,
        typeGeneralEventMsg = 143,
        typeTradeAllocRqstMsg = 142,
        typeRiskListRplyMsg = 141,
        typeRiskListRqstMsg = 140,
        typeFuturesSymListRplyMsg = 139,
        typeFuturesSymListRqstMsg = 138,
        typeStationSymListRplyMsg = 137,
        typeStationSymListRqstMsg = 136,
        typeCommMaintRplyMsg = 135,
        typeCommMaintRqstMsg = 134,
        typeCommListRplyMsg = 133,
        typeCommListRqstMsg = 132,
        typeFuturesTradeUpdateMsg = 131,
        typeFuturesOrderUpdateMsg = 130,
        typeSymLookupRplyMsg = 129,
        typeSymLookupRqstMsg = 128,
        typeAcctAllocMaintRplyMsg = 127,
        typeAcctAllocMaintRqstMsg = 126,
        typeAcctAllocListRplyMsg = 125,
        typeAcctAllocListRqstMsg = 124,
        typeTopTenMsg = 123,
        typeTopTenRplyMsg = 122,
        typeTopTenRqstMsg = 121,
        typeTradeQueryRplyMsg = 120,
        typeTradeQueryRqstMsg = 119,
        typeOrderQueryRplyMsg = 118,
        typeOrderQueryRqstMsg = 117,
        typeBulletMaintRplyMsg = 116,
        typeBulletMaintRqstMsg = 115,
        typeBulletTradeUpdateMsg = 114,
        typeBulletOrderUpdateMsg = 113,
        typeConversionMaintRplyMsg = 112,
        typeConversionMaintRqstMsg = 111,
        typeBulletRoutingMaintRplyMsg = 110,
        typeBulletRoutingMaintRqstMsg = 109,
        typeBulletRoutingListRplyMsg = 108,
        typeBulletRoutingListRqstMsg = 107,
        typeScannerListRplyMsg = 106,
        typeScannerListRqstMsg = 105,
        typeScannerRplyMsg = 104,
        typeScannerRqstMsg = 103,
        typeHtbMaintRplyMsg = 102,
        typeHtbMaintRqstMsg = 101,
        typeLoginStatusRplyMsg = 100,
        typeLoginStatusRqstMsg = 99,
        typeLoginStatusMaintMsg = 98,
        typeLoginStatusMsg = 97,
        typeTimeSalesRqstMsg = 96,
        typePropDestListRplyMsg = 95,
        typePropDestListRqstMsg = 94,
        typePropDestListMaintRqstMsg = 93,
        typeMdxListRply2Msg = 92,
        typeMdxListRqst2Msg = 91,
        typeAlert2Msg = 90,
        typeEpMaintRplyMsg = 89,
        typeEpMaintRqstMsg = 88,
        typeEpUpdateMsg = 87,
        typeEpListRplyMsg = 86,
        typeEpListRqstMsg = 85,
        typeEtfUtpListMsg = 84,
        typeAlertMsg = 83,
        typeMdxListRplyMsg = 82,
        typeMdxListRqstMsg = 81,
        typeNewsHeadlineRplyMsg = 80,
        typeNewsHeadlineRqstMsg = 79,
        typeNewsStoryRplyMsg = 78,
        typeNewsStoryRqstMsg = 77,
        typeNewsHeadlineMsg = 76,
        typeLicenseKeyRplyMsg = 75,
        typeLicenseKeyRqstMsg = 74,
        typeMailListRplyMsg = 73,
        typeMailListRqstMsg = 72,
        typeNewMailMsg = 71,
        typeMailMsg = 70,
        typeChartRplyMsg = 69,
        typeChartRqstMsg = 68,
        typeAcctListMsg = 67,
        typeOpeningPositionMaintRplyMsg = 66,
        typeOpeningPositionMaintRqstMsg = 65,
        typeAcctUpdateMsg = 64,
        typeOrderIdMsg = 63,
        typeAcctMaintRplyMsg = 62,
        typeAcctMaintRqstMsg = 61,
        typeStationConfigMsg = 60,
        typeOrderMaintRplyMsg = 59,
        typeOrderMaintRqstMsg = 58,
        typeTradeMaintRplyMsg = 57,
        typeTradeMaintRqstMsg = 56,
        typeOrderRecordRplyMsg = 55,
        typeOrderRecordRqstMsg = 54,
        typeTradeRecordRplyMsg = 53,
        typeTradeRecordRqstMsg = 52,
        typeRoutingRplyMsg = 51,
        typeRoutingRqstMsg = 50,
        typeAcctRplyMsg = 49,
        typeAcctRqstMsg = 48,
        typeBookRplyMsg = 47,
        typeBookRqstMsg = 46,
        typeBookUpdateMsg = 45,
        typeServerIdListRplyMsg = 44,
        typeServerIdListRqstMsg = 43,
        typeStationUpdateMsg = 42,
        typeStationMaintRplyMsg = 41,
        typeStationMaintRqstMsg = 40,
        typeCloseOrdersMsg = 39,
        typeStationPositionMsg = 38,
        typePositionRplyMsg = 37,
        typePositionRqstMsg = 36,
        typePositionMsg = 35,
        typeStatusMsg = 34,
        typeAckMsg = 33,
        typeGeneralMsg = 32,
        /// <summary>
        /// Continues directly from typeStationListRqstMsg = 30 in the first run, so the two runs
        /// form one contiguous range.
        /// </summary>
        typeStationListRplyMsg = 31,
    }

    /// <summary>
    /// Order record bit indices 0 through 30, with OR_LAST = 31 as the exclusive bound, laid out
    /// like AcctFlags; OR_ODD_LOT = 6 corresponds to mask 1 &lt;&lt; 6 = 0x40.
    /// </summary>
    public enum OrderRecordFlags : int
    {
        OR_LAST = 31,
        OR_ETB_ACCT_LOCATE = 30,
        OR_ETB_SHARE_LMT = 29,
        OR_OCO_PARTIAL_CXL_ORDERS = 28,
        OR_AUTO_HEDGE = 27,
        OR_REVERSE = 26,
        OR_MANUAL_ORDER = 25,
        OR_DESK = 24,
        OR_OTS_REPORT = 23,
        OR_AUTO_DAY_TO_EXT = 22,
        OR_ORDER_MAINT = 21,
        OR_SMART_SWIPE = 20,
        OR_TRAIL_STOP_PRIMARY = 19,
        OR_AUTO_TRAIL_STOP = 18,
        OR_TRAIL_STOP = 17,
        OR_BUY_TO_COVER = 16,
        OR_OATS = 15,
        OR_AOE = 14,
        OR_ALLOCATION = 13,
        OR_ALLOC_PARENT = 12,
        OR_DOLLAR_BASED = 11,
        OR_PROCESSING = 10,
        OR_SERVER_HELD = 9,
        OR_FORWARD_DESK_FILLS = 8,
        OR_CHXPRESS = 7,
        OR_ODD_LOT = 6,
        OR_EXEMPT_HTB = 5,
        OR_ADD_LIQ_ONLY = 4,
        OR_RELEASED = 3,
        OR_SERVER_STOP = 2,
        OR_LOCATED = 1,
        OR_NOW_ORDER = 0,
        /// <summary>
        /// Alias of OR_NOW_ORDER at 0.
        /// </summary>
        OR_FIRST = 0,
    }

    /// <summary>
    /// Seven real members at 0 through 6, so masks built from them fit in one byte, the highest
    /// being 1 &lt;&lt; 6 = 0x40.
    /// </summary>
    public enum OrderRecordFlags2 : int
    {
        OR2_LAST = 7,
        OR2_T1_SETTLE = 6,
        OR2_STERLING = 5,
        OR2_COMPLEX_OPTION_LEG = 4,
        OR2_COMPLEX_OPTION = 3,
        OR2_SOLICITED = 2,
        OR2_SHORT_RESTRICTION = 1,
        OR2_EXCH_CXL = 0,
        OR2_FIRST = 0,
    }

    /// <summary>
    /// PF_COMPLEX_OPTION_LEG is the only real member; with PF_FIRST = 0 and PF_LAST = 1, a loop
    /// from FIRST while below LAST runs exactly once.
    /// </summary>
    public enum PositionFlags: int
    {
        PF_LAST = 1,
        PF_COMPLEX_OPTION_LEG = 0,
        PF_FIRST = 0,
    }

    /// <summary>
    /// Process type codes 0 through 21 with processLast = 22 as the exclusive bound and no FIRST
    /// alias; these are codes, not bit indices.
    /// </summary>
    public enum ProcessTypesNet : int
    {
        processLast = 22,
        processLightSpeed = 21,
        processEtna = 20,
        processRiskManager = 19,
        processCsDirector = 18,
        processQuoteConnectServer = 17,
        processQuoteManager = 16,
        processSystemMonitor = 15,
        processQuoteFeeder = 14,
        processForeign = 13,
        /// <summary>
        /// processAll = 12 lies inside the range, so a loop over every value below processLast also
        /// visits it like any other process type.
        /// </summary>
        processAll = 12,
        processQuoteServer = 11,
        processMsgHandler = 10,
        processReport = 9,
        processStation = 8,
        processManager = 7,
        processInterface = 6,
        processTanker = 5,
        processLineHandler = 4,
        processGiveupHandler = 3,
        processDbServer = 2,
        processConnectServer = 1,
        /// <summary>
        /// processUnknown is 0, the default for any uninitialized ProcessTypesNet value.
        /// </summary>
        processUnknown = 0,
    }

    /// <summary>
    /// Entitlement indices 0 through 59 with qeLast = 60 as the exclusive bound, plus qeAll = 127
    /// outside that range, so a FIRST-to-LAST loop never reaches qeAll. Values above 31 do not fit
    /// an int mask: in C# the int expression 1 &lt;&lt; 59 shifts by 59 &amp; 31 = 27, so a mask
    /// for qeNewsBrazilian needs 1L &lt;&lt; 59.
    /// </summary>
    public enum QuoteEntitlements: int
    {
        qeAll = 127,
        qeLast = 60,
        qeNewsBrazilian = 59,
        qeBmf = 58,
        qeBovespa = 57,
        qeForex = 56,
        qe_Euronext = 55,
        qeOmegaBookCanada = 54,
        qeAlphaBookCanada = 53,
        qePureBookCanada = 52,
        qeChixBookCanada = 51,
        qeNasdaqTdds = 50,
        qeNasdaqBbds = 49,
        qeNewsBasic = 48,
        qe_SpIndex = 47,
        qe_NasdaqOmxBookEurope = 46,
        qeNyseAlerts = 45,
        qeEdgxBook = 44,
        qeEdgaBook = 43,
        qeBatsBook = 42,
        qe_BatsBookEurope = 41,
        qe_ChixBookEurope = 40,
        qeCboeMdx = 39,
        qeTsxVentureL2 = 38,
        qe_TsxVentureL1 = 37,
        qeTsxL2 = 36,
        qe_LseUkEquityL2 = 35,
        qe_LseUkEquityL1 = 34,
        qe_LseIntlEquityL2 = 33,
        qe_LseIntlEquityL1 = 32,
        qeNotUsed1 = 31,
        qe_LseCoveredWarrantsL1 = 30,
        qeNasdaqOpenView = 29,
        qePinkSheetsL2 = 28,
        qePinkSheetsL1 = 27,
        qeNasdaqGids = 26,
        qeArcaBookListedEtf = 25,
        qeNasdaqTotalView = 24,
        qe_InetBook = 23,
        qeArcaBookOtcUtp = 22,
        qeNasdaqOmdf = 21,
        qeCmeEmini = 20,
        qeTsxL1 = 19,
        qeNyseOpenBook = 18,
        qeNyseGlobalIndex = 17,
        qeCoMex = 16,
        qeNyMex = 15,
        qeNewsBt = 14,
        qeNewsCx = 13,
        qeAmexOpenBook = 12,
        qeCbot = 11,
        qeCme = 10,
        qeOpra = 9,
        qeDjIndex = 8,
        qeByxBook = 7,
        qeNasdaqL2 = 6,
        qeNasdaqBidAsk = 5,
        qeNasdaqL1 = 4,
        qeAmexBidAsk = 3,
        qeAmexL1 = 2,
        qeNyseBidAsk = 1,
        qeNyseL1 = 0,
        /// <summary>
        /// Alias of qeNyseL1 at 0.
        /// </summary>
        qeFirst = 0,
    }

    /// <summary>
    /// Codes like AcctStatus, with ENABLED = 0 as the default and DISABLED = 1, but value 2 is
    /// SUSPENDED here where AcctStatus has COVER_ONLY, so casting between the two enums by value
    /// turns one into the other.
    /// </summary>
    public enum StationStatus : int
    {
        SUSPENDED = 2,
        DISABLED = 1,
        ENABLED = 0,
    }

    /// <summary>
    /// Trader feature bit indices 0 through 30 with FF_LAST = 31 as the exclusive bound, laid out
    /// like AcctFlags; FF_ENABLE_GTC = 5 corresponds to mask 1 &lt;&lt; 5 = 0x20.
    /// </summary>
    public enum TraderFlags : int
    {
        FF_LAST = 31,
        FF_ALLOW_SOLICITED_SELECTION = 30,
        FF_ALLOW_UNTHROTTLED_QUOTE_RQSTS = 29,
        FF_ALLOW_UNTHROTTLED_ORDERS = 28,
        FF_SYMBOL_LIMIT = 27,
        FF_ENABLE_ACTIVITY_LOG = 26,
        FF_ENABLE_HOT_KEY_REPEAT = 25,
        FF_SHOW_BROKER_INFO = 24,
        FF_ENABLE_AUTO_HEDGE = 23,
        FF_ALLOW_BP_MAINT = 22,
        FF_ALLOW_QUOTE_ENTITLEMENT = 21,
        FF_ENABLE_OPTIONS = 20,
        FF_ALLOW_BUY_TO_COVER = 19,
        FF_ALLOW_PRO_TRADE_ENTRY = 18,
        FF_ENABLE_SMART_SWIPE = 17,
        FF_TRAIL_STOP = 16,
        FF_ENABLE_AOE = 15,
        FF_ENABLE_ALLOCATION = 14,
        FF_ENABLE_DESK = 13,
        FF_ENABLE_FUTURES = 12,
        FF_ENABLE_ADD_DELETE_STATION = 11,
        FF_ENABLE_ADD_DELETE_ACCT = 10,
        FF_EXPIRE_DATE = 9,
        FF_SERVER_STOP = 8,
        FF_NEW_QUOTES = 7,
        FF_ALLOW_RISK_MAINT = 6,
        FF_ENABLE_GTC = 5,
        FF_ENABLE_ACTIVEX_API = 4,
        FF_ENABLE_TRADE_MAINT = 3,
        FF_ENABLE_DDE = 2,
        FF_PROFESSIONAL_QUOTE_USER = 1,
        FF_ECHO_POINT = 0,
        /// <summary>
        /// Alias of FF_ECHO_POINT at 0.
        /// </summary>
        FF_FIRST = 0,
    }

    /// <summary>
    /// Region bit indices 0 through 8 with TRF_LAST = 9 as the exclusive bound; the highest mask,
    /// for TRF_RUSSIA, is 1 &lt;&lt; 8 = 0x100.
    /// </summary>
    public enum TradingRegionFlags : int
    {
        TRF_LAST = 9,
        TRF_RUSSIA = 8,
        TRF_CHINA = 7,
        TRF_HONG_KONG = 6,
        TRF_AUSTRALIA = 5,
        TRF_JAPAN = 4,
        TRF_LATIN_AMERICA = 3,
        TRF_EUROPE = 2,
        TRF_CANADA = 1,
        TRF_US = 0,
        /// <summary>
        /// Alias of TRF_US at 0.
        /// </summary>
        TRF_FIRST = 0
    }

}
