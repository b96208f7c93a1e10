/*
 * Turns native message records into "tag=value~" text and back, and copies or frees what those
 * records own. The tag table is parsed once into a map from field name to tag. LayoutOf then works
 * out each record type's field offsets by reflection, gives each field a kind and a tag, and
 * caches the result. EncodeBody and DecodeBody walk that layout over a raw pointer: the record's
 * own fields first, its CBaseMsg header on request, and its item lists last, one level deeper per
 * item. CopyContents and DestroyContents use the same layouts to find the received text and the
 * item lists that a record owns.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;

namespace PelveDex
{
    /// <summary>
    /// The body codec. A body is a run of "tag=value~" fields; the tag of each record field comes
    /// from the one table below, looked up by the field's name, so a record goes on the wire with
    /// every tagged field that is not zero or empty (the routing info always). An item list goes
    /// last, each item as its list's tag with the item's number, then the item's fields.
    /// </summary>
    public static unsafe class WireCodec
    {
        #region the table of tags
        /// <summary>
        /// "tag field-name" per row. A field name means the same on every record that has it.
        /// Tags 1 and 2 are the encoding-1 header's.
        /// </summary>
        static readonly string[] s_rgTags =
        {
            // CBaseMsg: routing info and reject
            "3 m_strSourceHostName", "4 m_strSourceIp", "5 m_nSourcePort", "6 m_nSourceThreadId",
            "7 m_nDbsNo", "8 m_chInstrument", "9 m_bReject", "10 m_nRejectReason",
            // common names
            "20 m_strStation", "21 m_acStation", "22 m_strSym", "23 m_sSym", "24 m_chExch",
            "25 m_strCompanyName", "26 m_nEntitlement", "27 m_nRecordId", "28 m_sId",
            // IdentifyMsg
            "30 m_pid", "31 m_nProcessType", "32 m_LocalHostName", "33 m_LocalIp", "34 m_nLocalPort",
            "35 m_dwThreadId",
            // GeneralMsg
            "40 m_nAction", "41 m_sValue",
            // QuoteRqstMsg and its symbols
            "50 m_nLevel", "51 m_nRqstId", "52 m_bRegistering", "53 m_bSnapQuote",
            "54 m_chTimeSalesType", "55 m_chMarket", "56 m_nFundamentalData", "57 m_Syms",
            // QuoteRplyMsg's items, QuoteMsg
            "60 m_QuoteItems", "61 m_fLastPrice", "62 m_nPriceDisplay", "63 m_nAvgVolume",
            "64 m_fBidPrice", "65 m_fAskPrice", "66 m_fHighPrice", "67 m_fLowPrice",
            "68 m_fOpenPrice", "69 m_fClosePrice", "70 m_nCumVolume", "71 m_nLastSize",
            "72 m_nPrePostLastSize", "73 m_strUpdateTime", "74 m_nBidSize", "75 m_nAskSize",
            "76 m_bitValidFields1", "77 m_bitValidFields2", "78 m_bitFlags2",
            // ChartRqstMsg, ChartRplyMsg and its items
            "80 m_sStartTime", "81 m_sEndTime", "82 m_chRqstType", "83 m_nRqstFields",
            "84 m_nDuration", "85 m_nGranularity", "86 m_nInterval", "87 m_nMinItems",
            "88 m_pChartHash", "89 m_nVolume", "90 m_fInPrice", "91 m_fOutPrice", "92 m_tm",
            // StationConfigMsg
            "100 m_nFeatures", "101 m_nFeatures2", "102 m_nFeature3", "103 m_nFeatures4",
            "104 m_nFeatures5", "105 m_nFeatures6", "106 m_nFeatures7", "107 m_nFeatures8",
            "108 m_bChart", "109 m_nEqQtyLmt", "110 m_nEqDollarLmt", "111 m_nSymbolLimit",
            "112 m_nRegionFlags", "113 m_chLiteMode", "114 m_nSymbolLimitLite",
            "115 m_nMaxWndPerType", "116 m_acExpireDateScanner", "117 m_chTaxCode", "118 m_acName",
            "119 m_acEmail", "120 m_acCity", "121 m_acState", "122 m_acCountry",
            "123 m_QuoteEntitlements",
            // AcctUpdateMsg's margin tiers
            "130 m_MarginTiers", "131 m_szAcct", "132 m_chSide", "133 m_fFloorPrice", "134 m_chType1",
            "135 m_fValue1", "136 m_chType2", "137 m_fValue2",
            // LoginMsg
            "140 m_strPid", "141 m_strPassword", "142 m_strLocalHostName", "143 m_strLocalIp",
            "144 m_bReplaceLogin", "145 m_chStationType", "146 m_bAllowAcctMaint",
            "147 m_strServerTime", "148 m_strPriorTradingDate", "149 m_strLicenseWarning",
            "150 m_strMarketOpenTime", "151 m_strMarketCloseTime", "152 m_nFlags", "153 m_nFlags2",
            "154 m_strText", "155 m_strSettlementDate", "156 m_nFeatures3",
            // the account messages, their items and AcctUpdateMsg
            "200 m_szStation", "201 m_AcctGroupIdItems", "202 m_szDescription", "203 m_szGroupId",
            "204 m_szBoGroupId", "205 m_fNetLiq", "206 m_fMaintExcess", "207 m_nSeqNo",
            "208 m_szCommName", "209 m_fEquity", "210 m_fSMA", "211 m_fCashAvailable",
            "212 m_AcctItems", "213 m_szServerId", "214 m_szBoAcct", "215 m_chAcctType",
            "216 m_chAcctClass", "217 m_chOrigin", "218 m_chOatsAcctType",
            "219 m_nShortSaleEnforcement", "220 m_nLongSaleEnforcement", "221 m_fExposureLmt",
            "222 m_bExemptHardToBorrow", "223 m_szClearId", "224 m_szAggregateId", "225 m_fRate",
            "226 m_chUnit", "227 m_fMin", "228 m_fMax", "229 m_fAddition", "230 m_bPassThru",
            "231 m_szOptionsCommName", "232 m_fOptionsRate", "233 m_chOptionsUnit",
            "234 m_fOptionsMin", "235 m_fOptionsMax", "236 m_fOptionsAddition",
            "237 m_bCarryOverPosition", "238 m_szUser1", "239 m_szUser2", "240 m_szUser3",
            "241 m_szUser4", "242 m_szUser5", "243 m_szUpdateTime", "244 m_szUpdatePid",
            "245 m_szUpdateIp", "246 m_fMaxLoss", "247 m_fMaxLossLite", "248 m_chMaxLossAction",
            "249 m_fMinBal", "250 m_chMinBalAction", "251 m_nStatus", "252 m_szNotes",
            "253 m_nGetBuyPower", "254 m_fDayMulti", "255 m_fNightMulti", "256 m_fDayBuyPower",
            "257 m_fDayBuyPowerLite", "258 m_fNightBuyPower", "259 m_fNightBuyPowerLite",
            "260 m_nMaxOptionsPos", "261 m_fExchSurplus", "262 m_nFlags3", "263 m_nFlags4",
            "264 m_chLmpAction", "265 m_nLmpThreshold", "266 m_nLmpPercent", "267 m_szBaseCurrency",
            "268 m_fMinSymPrice", "269 m_fMaxSymPrice", "270 m_nMaxOpenOrders",
            "271 m_nMaxOpenOrdersLite", "272 m_nMaxOpenQty", "273 m_fDayFloatBp",
            "274 m_fNightFloatBp", "275 m_fMaxLossPct", "276 m_fMaxLossPctLite", "277 m_nMaxQty",
            "278 m_nMaxOptionsQty", "279 m_fMaxDollar", "280 m_fMaxOptionsDollar",
            "281 m_fAwayValue", "282 m_fOptionsAwayValue", "283 m_nAwayUnit",
            "284 m_nOptionsAwayUnit", "285 m_nMinAvgDailyVol", "286 m_sAggregateId",
            "287 m_sClearId", "288 m_sBoAcct", "289 m_sBoGroupId", "290 m_sServerId",
            "291 m_sUpdateTime", "292 m_sCommName", "293 m_sOptionsCommName", "294 m_chAction",
            "295 m_acct", "296 m_sOldAcct", "297 m_sDescription", "298 m_sGroupId", "299 m_sUser1",
            "300 m_sUser2", "301 m_sUser3", "302 m_sUser4", "303 m_sUser5", "304 m_sNotes",
            "305 m_saBaseCurrency",
            // the position messages and items
            "400 m_strAcct", "401 m_nRecordCnt", "402 m_nRqstRecordId", "403 m_nRqstRecordCnt",
            "404 m_strFileName", "405 m_PositionItems", "406 m_nSharesBot", "407 m_nSharesSld",
            "408 m_nTicketsBot", "409 m_nTicketsSld", "410 m_fDollarsBot", "411 m_fDollarsSld",
            "412 m_fReal", "413 m_fPositionCost", "414 m_fDayPositionCost",
            "415 m_nOpeningPosition", "416 m_nDayOpeningPos", "417 m_nSharesSldLong",
            "418 m_nSharesSldShort", "419 m_nTicketsSldLong", "420 m_nTicketsSldShort",
            "421 m_fDollarsSldLong", "422 m_fDollarsSldShort", "423 m_nLocate",
            "424 m_strLocateBroker", "425 m_fMarkToMkt", "426 m_fMarginReq", "427 m_fMarginRelease",
            // the order list messages and items
            "500 m_OrderUpdateItems", "501 m_strClOrdId", "502 m_strExchClOrdId",
            "503 m_strExchOrderId", "504 m_strExchOrderId2", "505 m_nQty", "506 m_nMinQty",
            "507 m_nLvsQty", "508 m_nDisplay", "509 m_nRefreshQty", "510 m_chListingExch",
            "511 m_fLmtPrice", "512 m_fStpPrice", "513 m_nPriceType", "514 m_fUrStpdPrice",
            "515 m_chTif", "516 m_nTifSeconds", "517 m_strExecInst", "518 m_strDest",
            "519 m_strExecBroker", "520 m_nCumExecQty", "521 m_fAvgExecPrice", "522 m_strOrderTime",
            "523 m_chSource", "524 m_chMsgConfirm", "525 m_nUserData", "526 m_fDiscretion",
            "527 m_fPegDiff", "528 m_strTempId", "529 m_strCommName", "530 m_strOrderCreator",
            "531 m_strGoodTilDate", "532 m_strBatchId", "533 m_nParentRecordId", "534 m_nAllocId",
            "535 m_strUser", "536 m_fTrailAmt", "537 m_fTrailInc", "538 m_nTrailId",
            "539 m_fTriggerPrice", "540 m_strOrderRcvdTime", "541 m_strGiveup",
            "542 m_strBasketName", "543 m_nBasketRecordId", "544 m_fSnapLast", "545 m_fSnapBid",
            "546 m_fSnapAsk", "547 m_strBoAcct", "548 m_nOcoId", "549 m_strSenderPid",
            "550 m_nOfferQty", "551 m_fOfferPrice", "552 m_strStrategy", "553 m_strStartTime",
            "554 m_strEndTime", "555 m_nMaxPctVolume", "556 m_nMinPctVolume",
            "557 m_nExecAggression", "558 m_fPctPerSlice", "559 m_nPingInterval",
            "560 m_nRefreshInterval", "561 m_fPremium", "562 m_fRatio", "563 m_fCashComponent",
            "564 m_strPairId", "565 m_nIgnorePrintsSize", "566 m_nIgnorePrintsPct",
            "567 m_nPriceTolerance", "568 m_fTilt", "569 m_nQtyToleranceSize",
            "570 m_nMarketStructure", "571 m_nOrderCompletion", "572 m_nAuction",
            "573 m_fTargetPctVolume", "574 m_fTargetPrice", "575 m_strPriceType",
            "576 m_fReactPrice", "577 m_nQtyTolerancePct", "578 m_strSorPreference",
            "579 m_fMaxHighPctDeviation", "580 m_fMaxLowPctDeviation", "581 m_fExecPriceLmt",
            "582 m_fAvgPriceLmt", "583 m_bMoo", "584 m_bMoc", "585 m_bOpportunisticTrade",
            "586 m_bTakeLiquidity", "587 m_nSizeLow", "588 m_nSizeMax", "589 m_strRiskFactor",
            "590 m_strUnderlying", "591 m_strMaturity", "592 m_fStrikePrice", "593 m_chOpenClose",
            "594 m_chPutCall", "595 m_chCoverUncover", "596 m_nRatioQty", "597 m_strSpreadId",
            "598 m_strCurrency", "599 m_strSettCurrency", "600 m_strFutSettDate",
            // the trade list messages and items
            "700 m_szSym", "701 m_szDate", "702 m_bPriorTradingDate", "703 m_achStation",
            "704 m_achAcct", "705 m_achSym", "706 m_achDate", "707 m_TradeUpdateItems",
            "708 m_achClOrdId", "709 m_achExchClOrdId", "710 m_achExchOrderId",
            "711 m_achExchOrderId2", "712 m_achExchExecId", "713 m_fExecPrice",
            "714 m_achGoodTilDate", "715 m_achExecInst", "716 m_achDest", "717 m_achExecBroker",
            "718 m_achSpecialist", "719 m_achContra", "720 m_bPossDupe", "721 m_achOrderTime",
            "722 m_achTradeTime", "723 m_achUpdateTime", "724 m_nOrderRecordId", "725 m_bClear",
            "726 m_bEcnFee", "727 m_chBillNoBill", "728 m_chCommType", "729 m_fCommRate",
            "730 m_achCommName", "731 m_bCoverPos", "732 m_nCoverQty", "733 m_achOrderCreator",
            "734 m_chLiquidity", "735 m_achNativeLiq", "736 m_achEcnFlag", "737 m_fEcnFee",
            "738 m_achBatchId", "739 m_achStrategy", "740 m_achAcronym", "741 m_achLocateBroker",
            "742 m_achGiveup", "743 m_achBasketName", "744 m_achUser1", "745 m_achUser2",
            "746 m_achUser3", "747 m_achUser4", "748 m_achUser5", "749 m_achLastMkt",
            "750 m_achUnderlying", "751 m_achMaturity", "752 m_achSpreadId", "753 m_achCurrency",
            "754 m_achSettCurrency", "755 m_achFutSettDate", "756 m_fSettCurrAmt",
            // the risk list messages and items
            "800 m_acMasterAcct", "801 m_RiskItems", "802 m_acAcct", "803 m_acDestination",
            "804 m_acProduct", "805 m_chType", "806 m_fMargin", "807 m_nMarginAdj", "808 m_nQtyLmt",
            "809 m_nPosLmt", "810 m_fDollarLmt", "811 m_fPosCostLmt", "812 m_nOpenOrderLmt",
            // the routing messages and items
            "830 m_RoutingItems", "831 m_acGiveup",
            // the station list messages, their items and StationUpdateMsg
            "850 m_StationItems", "851 m_acDesc", "852 m_acPassword", "853 m_nShareMultiplier",
            "854 m_nDollarMultiplier", "855 m_nLevel1FilterMask", "856 m_nLevel2FilterMask",
            "857 m_nLevel3FilterMask", "858 m_nLevel4FilterMask", "859 m_acExpireDate",
            "860 m_acExpireDateLite", "861 m_acNotes", "862 m_acFirm", "863 m_acFirm2",
            "864 m_acFirm3", "865 m_acFirm4", "866 m_acFirm5", "867 m_acLargetrId", "868 m_acUser1",
            "869 m_acUser2", "870 m_acUser3", "871 m_acUser4", "872 m_acUser5",
            "873 m_achDescription", "874 m_achServerId", "875 m_chTraderType", "876 m_achPassword",
            "877 m_nShareLimit", "878 m_fDollarLimit", "879 m_QuoteEntitlementMasks",
            "880 m_achExpireDate", "881 m_achExpireDateLite", "882 m_achExpireDateScanner",
            "883 m_bNoAcct", "884 m_bNoStation", "885 m_bNoDest", "886 m_bNoComm",
            "887 m_bNoLoginServer", "888 m_nFieldMask", "889 m_nFeaturesMask",
            "890 m_nFeaturesMask2", "891 m_nFeaturesMask3", "892 m_nFeaturesMask4",
            "893 m_nFeaturesMask5", "894 m_nFeaturesMask6", "895 m_nFeaturesMask7",
            "896 m_nFeaturesMask8", "897 m_achNotes", "898 m_achFirm", "899 m_achFirm2",
            "900 m_achFirm3", "901 m_achFirm4", "902 m_achFirm5", "903 m_achLargeTraderId",
            "904 m_achName", "905 m_achEmail", "906 m_achCity", "907 m_achState",
            "908 m_achCountry", "909 m_nRegionFlagsMask", "910 m_AcctNames", "911 m_StationNames",
            "912 m_CommNames", "913 m_szName", "914 m_bLoggedIn",
            // the destination list messages
            "950 m_sStation", "951 m_DbsNo", "952 m_nDestCount",
        };

        /// <summary>
        /// Field name to tag, filled once by the static constructor. A field whose name is not here
        /// gets tag 0 and never goes on the wire.
        /// </summary>
        static readonly Dictionary<string, int> s_mapTagOfName = new Dictionary<string, int>();
        /// <summary>
        /// The routing fields (source host name, IP, port and thread id). The encoder writes them
        /// even when empty, and DecodeRoutingInfo succeeds only when all four were read.
        /// </summary>
        static readonly int[] s_rgRoutingTags = { 3, 4, 5, 6 };

        /// <summary>
        /// Splits each row at its single space, e.g. "505 m_nQty" gives key "m_nQty" and tag 505.
        /// </summary>
        static WireCodec()
        {
            foreach (string strRow in s_rgTags)
            {
                string[] rg = strRow.Split(' ');
                // Dictionary.Add throws on a repeated field name, so a name listed twice makes the
                // type initializer fail. Repeated tag numbers are not checked here.
                s_mapTagOfName.Add(rg[1], int.Parse(rg[0], CultureInfo.InvariantCulture));
            }
        }
        #endregion

        #region record layouts
        /// <summary>
        /// How a slot's bytes are read and written. Header marks an embedded CBaseMsg, List an
        /// attributed CItemList, and Skip a field that takes up room in the layout but is never
        /// encoded or decoded.
        /// </summary>
        enum Kind { Int8, UInt8, Bool, Int32, UInt32, Double, CharString, WideString, IntArray, List, Header, Skip }

        /// <summary>
        /// One field of a record: where it sits, how to read it and which tag it has on the wire.
        /// </summary>
        sealed class Slot
        {
            public int m_nOffset;
            public Kind m_kind;
            public int m_nCount;          // characters or array elements
            public Type m_tItem;          // List: the item record
            public int m_nTag;            // 0: not on the wire
        }

        /// <summary>
        /// A record's size, rounded up to its alignment, and its alignment, which is the largest
        /// alignment of any field. Slots are kept in field order.
        /// </summary>
        sealed class Layout
        {
            public int m_cb;
            public int m_nAlign;
            public List<Slot> m_listSlots = new List<Slot>();
        }

        /// <summary>
        /// Layouts are cached per type, because each is built by reflection and every encode,
        /// decode, copy and free looks them up again.
        /// </summary>
        static readonly Dictionary<Type, Layout> s_mapLayouts = new Dictionary<Type, Layout>();

        /// <summary>
        /// The sequential layout of an unmanaged struct, computed from its fields.
        /// </summary>
        static Layout LayoutOf(Type t)
        {
            // Monitor locks are reentrant, so the recursive LayoutOf call for a struct field takes
            // this same lock again without blocking.
            lock (s_mapLayouts)
            {
                Layout layout;
                if (s_mapLayouts.TryGetValue(t, out layout))
                    return layout;
                layout = new Layout { m_nAlign = 1 };
                // Fields are sorted by metadata token, so offsets follow the order the fields are
                // declared in the type's metadata, the same order a sequential layout uses.
                FieldInfo[] rgFields = t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
                    .OrderBy(f => f.MetadataToken).ToArray();
                foreach (FieldInfo fi in rgFields)
                {
                    Slot slot = new Slot();
                    int cb, nAlign;
                    FixedBufferAttribute fixedBuf = fi.GetCustomAttribute<FixedBufferAttribute>();
                    Type tField = fi.FieldType;
                    // A fixed buffer is aligned like its element and takes element size times
                    // length. For example, fixed sbyte[64] gives 64 bytes, aligned to 1, of kind
                    // CharString with a count of 64, and fixed char[256] gives 512 bytes of kind
                    // WideString.
                    if (fixedBuf != null)
                    {
                        nAlign = SizeOf(fixedBuf.ElementType);
                        cb = nAlign * fixedBuf.Length;
                        slot.m_nCount = fixedBuf.Length;
                        slot.m_kind = fixedBuf.ElementType == typeof(sbyte) ? Kind.CharString
                            : fixedBuf.ElementType == typeof(int) ? Kind.IntArray
                            : fixedBuf.ElementType == typeof(char) ? Kind.WideString : Kind.Skip;
                    }
                    else if (tField.IsPointer || tField == typeof(IntPtr))
                    {
                        // A pointer is laid out at pointer size but never encoded. This covers
                        // m_pszMsg and the list node pointers inside CItemList.
                        cb = nAlign = IntPtr.Size;
                        slot.m_kind = Kind.Skip;
                    }
                    else if (tField.IsPrimitive)
                    {
                        // A primitive's size is its alignment. Primitives other than the six
                        // handled kinds (for example long or float) get their room but are Skip.
                        cb = nAlign = SizeOf(tField);
                        slot.m_kind = tField == typeof(sbyte) ? Kind.Int8 : tField == typeof(byte) ? Kind.UInt8
                            : tField == typeof(bool) ? Kind.Bool : tField == typeof(int) ? Kind.Int32
                            : tField == typeof(uint) ? Kind.UInt32 : tField == typeof(double) ? Kind.Double : Kind.Skip;
                    }
                    else
                    {
                        // A struct field takes its size and alignment from the nested struct's own
                        // layout, which is built first and cached.
                        Layout inner = LayoutOf(tField);
                        cb = inner.m_cb;
                        nAlign = inner.m_nAlign;
                        ItemsAttribute items = fi.GetCustomAttribute<ItemsAttribute>();
                        // Only the [Items] attribute turns a struct field into a list. A CItemList
                        // without it holds four fields and so falls through to Skip.
                        if (items != null)
                        {
                            slot.m_kind = Kind.List;
                            slot.m_tItem = items.ItemType;
                        }
                        else if (tField == typeof(CBaseMsg))
                            slot.m_kind = Kind.Header;
                        else if (inner.m_listSlots.Count == 1 && inner.m_listSlots[0].m_nOffset == 0
                            && inner.m_listSlots[0].m_kind != Kind.Skip && inner.m_listSlots[0].m_kind != Kind.List)
                        {
                            // CSZ, CSTRING, CTIME and the bit words: the one field they hold
                            slot.m_kind = inner.m_listSlots[0].m_kind;
                            // The nested slot's offset is 0 by the condition above, so the outer
                            // slot's offset is used as is. The tag is the outer field's own: for
                            // example m_strSourceHostName, a CSZ, becomes a 64-character
                            // CharString with tag 3.
                            slot.m_nCount = inner.m_listSlots[0].m_nCount;
                        }
                        else
                            slot.m_kind = Kind.Skip;
                    }
                    // Rounds the running size up to the field's alignment. In a struct {sbyte a;
                    // int b; double c}: a sits at 0, b is rounded up from 1 to 4, c sits at 8, and
                    // the size is 16 with alignment 8.
                    layout.m_cb = (layout.m_cb + nAlign - 1) / nAlign * nAlign;
                    slot.m_nOffset = layout.m_cb;
                    layout.m_cb += cb;
                    layout.m_nAlign = Math.Max(layout.m_nAlign, nAlign);
                    int nTag;
                    if (s_mapTagOfName.TryGetValue(fi.Name, out nTag))
                        slot.m_nTag = nTag;
                    layout.m_listSlots.Add(slot);
                }
                // The tail is padded to the struct's alignment, and an empty struct gets size 1,
                // which matches what sizeof gives for it.
                layout.m_cb = Math.Max(1, (layout.m_cb + layout.m_nAlign - 1) / layout.m_nAlign * layout.m_nAlign);
                s_mapLayouts[t] = layout;
                return layout;
            }
        }

        /// <summary>
        /// Called only by reflection from SizeOf, which supplies the type argument.
        /// </summary>
        static int SizeOfT<T>() where T : unmanaged { return sizeof(T); }

        /// <summary>
        /// The runtime's size of an unmanaged struct.
        /// </summary>
        public static int SizeOf(Type t)
        {
            // Reflection turns a runtime Type into the generic argument that sizeof needs. It
            // throws if t is not an unmanaged type.
            return (int)typeof(WireCodec).GetMethod("SizeOfT", BindingFlags.Static | BindingFlags.NonPublic)
                .MakeGenericMethod(t).Invoke(null, null);
        }
        #endregion

        #region encoding
        /// <summary>
        /// Writes a record laid out as tRec at pRec. For example, a header with host "h", empty IP,
        /// port 0 and thread 7, followed by a field m_nQty of 100, gives "3=h~4=~5=0~6=7~505=100~".
        /// </summary>
        public static string EncodeBody(void* pRec, Type tRec)
        {
            StringBuilder sb = new StringBuilder();
            Encode(sb, (byte*)pRec, LayoutOf(tRec), true);
            return sb.ToString();
        }

        /// <summary>
        /// bHeader is true at the top level and inside the CBaseMsg header, and false for list
        /// items, so items never get the forced routing fields.
        /// </summary>
        static void Encode(StringBuilder sb, byte* p, Layout layout, bool bHeader)
        {
            foreach (Slot slot in layout.m_listSlots)
            {
                if (slot.m_kind == Kind.Header)
                {
                    // a header field that the record holds under the same name is the record's
                    Layout header = LayoutOf(typeof(CBaseMsg));
                    Layout own = new Layout();
                    // Drops the header fields whose tag the record also has among its own fields,
                    // so such a tag is written once, from the record's own field. DecodeBody's
                    // Find likewise looks in the record's own fields before the header.
                    own.m_listSlots.AddRange(header.m_listSlots.Where(h => !layout.m_listSlots.Any(s => s.m_nTag == h.m_nTag)));
                    Encode(sb, p + slot.m_nOffset, own, true);
                }
                else if (slot.m_nTag != 0 && slot.m_kind != Kind.List)
                {
                    string strValue = Format(p + slot.m_nOffset, slot);
                    // A routing tag is written even when its field is zero or empty, so that
                    // DecodeRoutingInfo finds all four tags.
                    bool bRouting = bHeader && Array.IndexOf(s_rgRoutingTags, slot.m_nTag) >= 0;
                    // An empty routing number is written as "0", but an empty routing string stays
                    // empty. Port 0 gives "5=0~" and an empty IP gives "4=~".
                    if (strValue.Length == 0 && bRouting && slot.m_kind != Kind.CharString)
                        strValue = "0";
                    if (strValue.Length > 0 || bRouting)
                        sb.Append(slot.m_nTag).Append('=').Append(strValue).Append('~');
                }
            }
            // Lists come after every scalar field. The decoder depends on this, because once an
            // item is open, later tags go to that item first.
            foreach (Slot slot in layout.m_listSlots)
            {
                if (slot.m_nTag == 0 || slot.m_kind != Kind.List)
                    continue;
                CItemList* pList = (CItemList*)(p + slot.m_nOffset);
                int n = 0;
                for (__POSITION* pos = pList->m_pHead; pos != null; pos = pos->next)
                {
                    // Each item starts with the list's tag and its 1-based number, e.g.
                    // "500=1~501=A~505=100~500=2~…". The decoder ignores the number and starts a
                    // new item on every occurrence of the tag.
                    sb.Append(slot.m_nTag).Append('=').Append(++n).Append('~');
                    Encode(sb, (byte*)pos->data, LayoutOf(slot.m_tItem), false);
                }
            }
        }

        /// <summary>
        /// A field as text; "" for zero and empty, which the decoder leaves as zero.
        /// </summary>
        static string Format(byte* p, Slot slot)
        {
            CultureInfo inv = CultureInfo.InvariantCulture;
            switch (slot.m_kind)
            {
                // A char field is written as its number, so 'B' gives "66".
                case Kind.Int8: return *(sbyte*)p == 0 ? "" : (*(sbyte*)p).ToString(inv);
                case Kind.UInt8: return *p == 0 ? "" : (*p).ToString(inv);
                case Kind.Bool: return *p == 0 ? "" : "1";
                case Kind.Int32: return *(int*)p == 0 ? "" : (*(int*)p).ToString(inv);
                case Kind.UInt32: return *(uint*)p == 0 ? "" : (*(uint*)p).ToString(inv);
                // "R" gives round-trip text, so Parse reads back the same double. Negative zero
                // also compares equal to 0 and is left out.
                case Kind.Double: return *(double*)p == 0 ? "" : (*(double*)p).ToString("R", inv);
                case Kind.CharString: return new string((sbyte*)p, 0, Length((sbyte*)p, slot.m_nCount));
                case Kind.WideString: return new string((char*)p, 0, Length((char*)p, slot.m_nCount));
                case Kind.IntArray:
                    string[] rg = new string[slot.m_nCount];
                    bool bAny = false;
                    for (int i = 0; i < slot.m_nCount; i++)
                    {
                        rg[i] = ((int*)p)[i].ToString(inv);
                        bAny |= ((int*)p)[i] != 0;
                    }
                    // If any element is not zero, all elements are written, zeros included, so
                    // their positions survive: {0,5,0} gives "0,5,0". If all are zero, nothing is
                    // written.
                    return bAny ? string.Join(",", rg) : "";
            }
            return "";
        }

        /// <summary>
        /// Scans for the terminator but stops at nMax, so a buffer that is full without a
        /// terminator still ends at its capacity.
        /// </summary>
        static int Length(sbyte* p, int nMax) { int n = 0; while (n < nMax && p[n] != 0) n++; return n; }
        static int Length(char* p, int nMax) { int n = 0; while (n < nMax && p[n] != 0) n++; return n; }
        #endregion

        #region decoding
        /// <summary>
        /// Reads a body into a zeroed or earlier-decoded record. Unknown tags are passed over;
        /// a body that is not a run of "tag=value~" throws FormatException. Returns the tags read
        /// into the record's header.
        /// </summary>
        public static HashSet<int> DecodeBody(byte* pBody, int cbBody, void* pRec, Type tRec, bool bHeaderOnly = false)
        {
            // Collects only tags that were parsed into header fields. DecodeRoutingInfo uses the
            // set to check for the four routing tags.
            HashSet<int> setHeaderTags = new HashSet<int>();
            // the records the next field may belong to: the message, then the items being read
            List<KeyValuePair<IntPtr, Layout>> stack = new List<KeyValuePair<IntPtr, Layout>>();
            // Level 0 is the message. Each list tag pushes the new item on top, and a tag that
            // only a lower level has pops the levels above it.
            stack.Add(new KeyValuePair<IntPtr, Layout>((IntPtr)pRec, LayoutOf(tRec)));
            int i = 0;
            while (i < cbBody)
            {
                // Finds '=' and then '~'. For "5=1234~" at i=0: iEq=1, iEnd=6, tag 5, value
                // "1234", and the next field starts at 7.
                int iEq = i, iEnd;
                while (iEq < cbBody && pBody[iEq] != '=' && pBody[iEq] != '~')
                    iEq++;
                iEnd = iEq;
                while (iEnd < cbBody && pBody[iEnd] != '~')
                    iEnd++;
                // Throws for a field with no '=', for '~' before '=', and for a last field missing
                // its closing '~'.
                if (iEq >= cbBody || pBody[iEq] != '=' || iEnd >= cbBody)
                    throw new FormatException("body field not tag=value~ at " + i);
                // NumberStyles.None accepts digits only, so an empty tag, a sign or whitespace
                // throws FormatException. A tag too large for int throws OverflowException.
                int nTag = int.Parse(new string((sbyte*)pBody, i, iEq - i), NumberStyles.None, CultureInfo.InvariantCulture);
                string strValue = new string((sbyte*)pBody, iEq + 1, iEnd - iEq - 1);
                i = iEnd + 1;
                // the innermost record that has this tag takes it
                int iLevel = stack.Count - 1;
                // Looks from the innermost open record outward. An unknown tag misses every level
                // and is passed over, unless this is a header-only read.
                for (; iLevel >= 0; iLevel--)
                {
                    byte* p = (byte*)stack[iLevel].Key;
                    // Reading straight into a CBaseMsg counts every tag found as a header tag. For
                    // any other record, Find sets this only when the tag lands in the embedded
                    // header.
                    bool bHeader = tRec == typeof(CBaseMsg);
                    Slot slot = Find(stack[iLevel].Value, nTag, ref p, ref bHeader);
                    if (slot == null)
                        continue;
                    // Closes the items opened above the level that took the tag. A second "500="
                    // found at the message level therefore ends item 1 before adding item 2.
                    stack.RemoveRange(iLevel + 1, stack.Count - iLevel - 1);
                    if (slot.m_kind == Kind.List)
                    {
                        // Makes room for an item through NativeList.Add, using the item's cached
                        // size. The pushed layout lets the fields that follow land in this item.
                        void* pItem = NativeList.Add((CItemList*)(p + slot.m_nOffset), LayoutOf(slot.m_tItem).m_cb);
                        stack.Add(new KeyValuePair<IntPtr, Layout>((IntPtr)pItem, LayoutOf(slot.m_tItem)));
                    }
                    else
                    {
                        // A tag that appears again overwrites the earlier value at the same level.
                        Parse(p + slot.m_nOffset, slot, strValue);
                        if (bHeader)
                            setHeaderTags.Add(nTag);
                    }
                    break;
                }
                // the header comes first in a body: a header-only read ends where it ends
                if (iLevel < 0 && bHeaderOnly)
                    break;
            }
            // When decoding into a non-header record, tags read into that record's own fields are
            // not in the set.
            return setHeaderTags;
        }

        /// <summary>
        /// The slot with this tag, the record's own before its CBaseMsg header's (p then points
        /// at the header).
        /// </summary>
        static Slot Find(Layout layout, int nTag, ref byte* p, ref bool bHeader)
        {
            // The record's own slots are searched first. On a match, p is left pointing at the
            // record, because the slot's offset is relative to it.
            foreach (Slot slot in layout.m_listSlots)
            {
                if (slot.m_nTag == nTag && slot.m_kind != Kind.Header)
                    return slot;
            }
            // Only if the record itself lacks the tag does the search go into each embedded
            // header, moving p to that header's start so the caller adds the header-relative
            // offset.
            foreach (Slot slot in layout.m_listSlots)
            {
                if (slot.m_kind != Kind.Header)
                    continue;
                byte* pHeader = p + slot.m_nOffset;
                Slot inner = Find(LayoutOf(typeof(CBaseMsg)), nTag, ref pHeader, ref bHeader);
                if (inner != null)
                {
                    p = pHeader;
                    bHeader = true;
                    return inner;
                }
            }
            return null;
        }

        /// <summary>
        /// An empty value writes zero. Numbers that do not fit their field, such as "300" for an
        /// Int8, throw OverflowException from the Parse call.
        /// </summary>
        static void Parse(byte* p, Slot slot, string str)
        {
            CultureInfo inv = CultureInfo.InvariantCulture;
            switch (slot.m_kind)
            {
                case Kind.Int8: *(sbyte*)p = str.Length == 0 ? (sbyte)0 : sbyte.Parse(str, inv); break;
                case Kind.UInt8: *p = str.Length == 0 ? (byte)0 : byte.Parse(str, inv); break;
                // Only "0" and "" give false. Any other text, such as "1" or "yes", gives true.
                case Kind.Bool: *p = (byte)(str.Length == 0 || str == "0" ? 0 : 1); break;
                case Kind.Int32: *(int*)p = str.Length == 0 ? 0 : int.Parse(str, inv); break;
                case Kind.UInt32: *(uint*)p = str.Length == 0 ? 0 : uint.Parse(str, inv); break;
                // NumberStyles.Float with the invariant culture reads the "R" text that Format
                // writes, exponents included.
                case Kind.Double: *(double*)p = str.Length == 0 ? 0 : double.Parse(str, NumberStyles.Float, inv); break;
                case Kind.CharString: NativeMsg.SetString((sbyte*)p, slot.m_nCount, str); break;
                case Kind.WideString: NativeMsg.SetString((char*)p, slot.m_nCount, str); break;
                case Kind.IntArray:
                    // Missing or empty elements become 0 and extra elements are dropped. "1,,3"
                    // into four ints gives 1,0,3,0.
                    string[] rg = str.Split(',');
                    for (int i = 0; i < slot.m_nCount; i++)
                        ((int*)p)[i] = i < rg.Length && rg[i].Length > 0 ? int.Parse(rg[i], inv) : 0;
                    break;
            }
        }

        /// <summary>
        /// Reads only the routing info of a received message's body; false when the body is not
        /// well formed or lacks any of the four routing fields.
        /// </summary>
        public static bool DecodeRoutingInfo(CBaseMsg* pMsg)
        {
            // The body is the m_nMsgBodyLen bytes that start m_nStartOfMsgBody bytes into the
            // received text. The parsed values are written straight into *pMsg.
            if (pMsg->m_pszMsg == null || pMsg->m_nMsgBodyLen <= 0)
                return false;
            try
            {
                // As a header-only read it stops at the first tag that CBaseMsg has no field for,
                // so the body's own fields are never parsed.
                HashSet<int> set = DecodeBody((byte*)pMsg->m_pszMsg + pMsg->m_nStartOfMsgBody, pMsg->m_nMsgBodyLen, pMsg, typeof(CBaseMsg), true);
                // Tags 7 to 10 may also have been read but are not required.
                return s_rgRoutingTags.All(set.Contains);
            }
            catch (FormatException)
            {
                // The parse errors DecodeBody can raise from malformed tags and values both end as
                // false, so no exception reaches the caller.
                return false;
            }
            catch (OverflowException)
            {
                return false;
            }
        }
        #endregion

        #region copying and freeing
        /// <summary>
        /// Gives a record copied byte for byte its own copy of what it owns (the received text,
        /// its item lists and theirs).
        /// </summary>
        public static void CopyContents(void* pRec, Type tRec)
        {
            // The caller has already copied the record byte for byte, so every pointer still
            // points at the source's memory. This replaces each one with a fresh allocation,
            // leaving the source's untouched.
            if (tRec == typeof(CBaseMsg))
            {
                CBaseMsg* pHeader = (CBaseMsg*)pRec;
                if (pHeader->m_pszMsg != null)
                {
                    // Counts the text up to its terminator, plus one byte, so the copy carries its
                    // own terminator.
                    int cb = Length(pHeader->m_pszMsg, int.MaxValue) + 1;
                    sbyte* pText = (sbyte*)NativeMsg.Alloc(cb);
                    Buffer.MemoryCopy(pHeader->m_pszMsg, pText, cb, cb);
                    pHeader->m_pszMsg = pText;
                }
                return;
            }
            // Goes through the same layout that EncodeBody uses, so embedded headers and
            // attributed lists are found at their computed offsets.
            foreach (Slot slot in LayoutOf(tRec).m_listSlots)
            {
                byte* p = (byte*)pRec + slot.m_nOffset;
                if (slot.m_kind == Kind.Header)
                    CopyContents(p, typeof(CBaseMsg));
                else if (slot.m_kind == Kind.List)
                {
                    // Keeps the source's nodes in old and empties this list before adding to it,
                    // so the new list never shares a node with the source.
                    CItemList old = *(CItemList*)p;
                    *(CItemList*)p = default(CItemList);
                    int cbItem = LayoutOf(slot.m_tItem).m_cb;
                    // Walks from head to tail, so the copied items keep their order. Each item is
                    // copied byte for byte and then recursed into, for any lists it owns.
                    for (__POSITION* pos = old.m_pHead; pos != null; pos = pos->next)
                    {
                        void* pItem = NativeList.Add((CItemList*)p, cbItem);
                        Buffer.MemoryCopy(pos->data, pItem, cbItem, cbItem);
                        CopyContents(pItem, slot.m_tItem);
                    }
                }
            }
        }


        /// <summary>
        /// Frees what a record owns (the received text, its item lists and theirs), not the
        /// record itself.
        /// </summary>
        public static void DestroyContents(void* pRec, Type tRec)
        {
            // Only the received text is owned by a CBaseMsg. It is nulled after freeing so that a
            // second call has no pointer left to free.
            if (tRec == typeof(CBaseMsg))
            {
                NativeMsg.Free(((CBaseMsg*)pRec)->m_pszMsg);
                ((CBaseMsg*)pRec)->m_pszMsg = null;
                return;
            }
            // Frees the header text and each list, recursing into items, but not pRec itself,
            // which belongs to the caller.
            foreach (Slot slot in LayoutOf(tRec).m_listSlots)
            {
                byte* p = (byte*)pRec + slot.m_nOffset;
                if (slot.m_kind == Kind.Header)
                    DestroyContents(p, typeof(CBaseMsg));
                else if (slot.m_kind == Kind.List)
                    FreeList((CItemList*)p, slot.m_tItem);
            }
        }

        /// <summary>
        /// Frees the items of a list, leaving it empty.
        /// </summary>
        public static void FreeList(CItemList* pList, Type tItem)
        {
            // Each node is freed together with its item, which sits in the same allocation. The
            // item's own contents are destroyed first.
            for (__POSITION* pos = pList->m_pHead; pos != null;)
            {
                // next is read before the node is freed, because it cannot be read once the node's
                // memory is released.
                __POSITION* pNext = pos->next;
                DestroyContents(pos->data, tItem);
                NativeMsg.Free(pos);
                pos = pNext;
            }
            *pList = default(CItemList);
        }
        #endregion
    }
}
