/*
 * Wraps a native account maintenance request record behind managed properties, so callers can read
 * and change account settings without touching the pointer. Numeric, character and flag properties
 * read from and write straight into the native record, so a set is seen at once by anything else
 * holding the same pointer. Text properties are read-only and copy the native characters into a
 * new managed string on each read. isNull reports whether a record is attached. Dispose releases
 * the native message through FreeMsg and then hands off to the base message's disposal.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class AcctUpdateMsg : BaseMsg
    {
        #region instance data

        /// <summary>
        /// Pointer to the native record behind every property. None of the accessors test it, so it
        /// must point at a live message before any property is read or set; isNull is the only
        /// member that checks it.
        /// </summary>
        unsafe CAcctMaintRqstMsg* m_pMsg;
        /// <summary>
        /// Managed list of margin tier items kept beside the native record rather than inside it.
        /// It starts empty, and changing it leaves the native message unchanged.
        /// </summary>
        public List<MarginTierItem> m_listMarginTier = new List<MarginTierItem>();
        #endregion // instance data

        /// <summary>
        /// Releases the native message through FreeMsg, the same step both Dispose paths take.
        /// </summary>
        private void DestroyMsg()
        {
            FreeMsg();
        }

        /// <summary>
        /// Boolean held in the native record; the U1 attributes describe the getter's return and
        /// the setter's value as one-byte booleans, as they do for m_bPassThru and
        /// m_bCarryOverPosition.
        /// </summary>
        public unsafe bool m_bExemptHardToBorrow
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_pMsg->m_bExemptHardToBorrow; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { m_pMsg->m_bExemptHardToBorrow = value; }
        }
        /// <summary>
        /// Read and written directly in the native record; no range check is made, so any integer
        /// given is stored as is.
        /// </summary>
        public unsafe int m_nShortSaleEnforcement
        {
            get { return m_pMsg->m_nShortSaleEnforcement; }
            set { m_pMsg->m_nShortSaleEnforcement = value; }
        }

        /// <summary>
        /// Text fields such as this are read-only. Each read builds a new managed string from the
        /// native characters up to the first null terminator, so a string already returned does not
        /// follow later changes to the record.
        /// </summary>
        public unsafe string m_strAggregateId
        {
            get { return new string(m_pMsg->m_sAggregateId.m_strValue.data()); }
        }
        public unsafe string m_strClearId
        {
            get { return new string(m_pMsg->m_sClearId.m_strValue.data()); }
        }

        public unsafe int m_nLongSaleEnforcement
        {
            get { return m_pMsg->m_nLongSaleEnforcement; }
            set { m_pMsg->m_nLongSaleEnforcement = value; }
        }

        /// <summary>
        /// Doubles like this one are copied in and out of the native record unchanged; no
        /// validation or rounding happens on set.
        /// </summary>
        public unsafe double m_fExposureLmt
        {
            get { return m_pMsg->m_fExposureLmt; }
            set { m_pMsg->m_fExposureLmt = value; }
        }
        public unsafe string m_strBoAcct
        {
            get { return new string(m_pMsg->m_sBoAcct.m_strValue.data()); }
        }
        public unsafe string m_strBoGroupId
        {
            get { return new string(m_pMsg->m_sBoGroupId.m_strValue.data()); }
        }
        /// <summary>
        /// Character-coded settings are exposed as sbyte, so a code byte above 127 reads back as
        /// negative; a byte of 0xC8 reads as -56.
        /// </summary>
        public unsafe sbyte m_chAcctType
        {
            get { return m_pMsg->m_chAcctType; }
            set { m_pMsg->m_chAcctType = value; }
        }
        public unsafe sbyte m_chAcctClass
        {
            get { return m_pMsg->m_chAcctClass; }
            set { m_pMsg->m_chAcctClass = value; }
        }
        public unsafe sbyte m_chLiteMode
        {
            get { return m_pMsg->m_chLiteMode; }
            set { m_pMsg->m_chLiteMode = value; }
        }
        public unsafe string m_strServerId
        {
            get { return new string(m_pMsg->m_sServerId.m_strValue.data()); }
        }
        public unsafe string m_strUpdateTime
        {
            get { return new string(m_pMsg->m_sUpdateTime.m_strValue.data()); }
        }

        /// <summary>
        /// The m_strCommName group is stored field by field: the name is read-only text, while
        /// rate, unit, min, max and addition are written straight into the record. Nothing here
        /// checks that m_fMin stays below m_fMax.
        /// </summary>
        public unsafe string m_strCommName
        {
            get { return new string(m_pMsg->m_sCommName.m_strValue.data()); }
        }
        public unsafe double m_fRate
        {
            get { return m_pMsg->m_fRate; }
            set { m_pMsg->m_fRate = value; }
        }
        public unsafe sbyte m_chUnit
        {
            get { return m_pMsg->m_chUnit; }
            set { m_pMsg->m_chUnit = value; }
        }
        public unsafe double m_fMin
        {
            get { return m_pMsg->m_fMin; }
            set { m_pMsg->m_fMin = value; }
        }
        public unsafe double m_fMax
        {
            get { return m_pMsg->m_fMax; }
            set { m_pMsg->m_fMax = value; }
        }
        public unsafe double m_fAddition
        {
            get { return m_pMsg->m_fAddition; }
            set { m_pMsg->m_fAddition = value; }
        }
        public unsafe bool m_bPassThru
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_pMsg->m_bPassThru; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { m_pMsg->m_bPassThru = value; }
        }
        /// <summary>
        /// The options group mirrors the group above field for field, each property backed by its
        /// own native field, so setting one group leaves the other untouched.
        /// </summary>
        public unsafe string m_strOptionsCommName
        {
            get { return new string(m_pMsg->m_sOptionsCommName.m_strValue.data()); }
        }
        public unsafe double m_fOptionsRate
        {
            get { return m_pMsg->m_fOptionsRate; }
            set { m_pMsg->m_fOptionsRate = value; }
        }
        public unsafe sbyte m_chOptionsUnit
        {
            get { return m_pMsg->m_chOptionsUnit; }
            set { m_pMsg->m_chOptionsUnit = value; }
        }
        public unsafe double m_fOptionsMin
        {
            get { return m_pMsg->m_fOptionsMin; }
            set { m_pMsg->m_fOptionsMin = value; }
        }
        public unsafe double m_fOptionsMax
        {
            get { return m_pMsg->m_fOptionsMax; }
            set { m_pMsg->m_fOptionsMax = value; }
        }
        public unsafe double m_fOptionsAddition
        {
            get { return m_pMsg->m_fOptionsAddition; }
            set { m_pMsg->m_fOptionsAddition = value; }
        }
        public unsafe bool m_bCarryOverPosition
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_pMsg->m_bCarryOverPosition; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { m_pMsg->m_bCarryOverPosition = value; }
        }
        public unsafe double m_fNetLiq
        {
            get { return m_pMsg->m_fNetLiq; }
            set { m_pMsg->m_fNetLiq = value; }
        }
        public unsafe double m_fMaintExcess
        {
            get { return m_pMsg->m_fMaintExcess; }
            set { m_pMsg->m_fMaintExcess = value; }
        }
        /// <summary>
        /// Action code byte, stored as given with no check against a set of allowed codes.
        /// </summary>
        public unsafe sbyte m_chAction
        {
            get { return m_pMsg->m_chAction; }
            set { m_pMsg->m_chAction = value; }
        }
        /// <summary>
        /// Reads the native m_acct field, whose name does not follow the s-prefixed pattern of the
        /// other text fields.
        /// </summary>
        public unsafe string m_strAcct
        {
            get { return new string(m_pMsg->m_acct.m_strValue.data()); }
        }
        public unsafe string m_strOldAcct
        {
            get { return new string(m_pMsg->m_sOldAcct.m_strValue.data()); }
        }
        public unsafe string m_strDescription
        {
            get { return new string(m_pMsg->m_sDescription.m_strValue.data()); }
        }
        public unsafe string m_strGroupId
        {
            get { return new string(m_pMsg->m_sGroupId.m_strValue.data()); }
        }
        /// <summary>
        /// Unlike m_nFlags2 through m_nFlags4, this flags word has only a getter, so it can be read
        /// but not changed through this wrapper.
        /// </summary>
        public unsafe  int m_nFlags
        {
            get { return m_pMsg->m_nFlags; }
        }
        /// <summary>
        /// The five user text fields are read-only copies, one native field each.
        /// </summary>
        public unsafe string m_strUser1
        {
            get { return new string(m_pMsg->m_sUser1.m_strValue.data()); }
        }
        public unsafe string m_strUser2
        {
            get { return new string(m_pMsg->m_sUser2.m_strValue.data()); }
        }
        public unsafe string m_strUser3
        {
            get { return new string(m_pMsg->m_sUser3.m_strValue.data()); }
        }
        public unsafe string m_strUser4
        {
            get { return new string(m_pMsg->m_sUser4.m_strValue.data()); }
        }
        public unsafe string m_strUser5
        {
            get { return new string(m_pMsg->m_sUser5.m_strValue.data()); }
        }

        public unsafe double m_fEquity
        {
            get { return m_pMsg->m_fEquity; }
            set { m_pMsg->m_fEquity = value; }
        }

        public unsafe sbyte m_chInstrument
        {
            get { return m_pMsg->m_chInstrument; }
            set { m_pMsg->m_chInstrument = value; }
        }

        /// <summary>
        /// The plain and Lite limits in this class are separate native fields; setting one never
        /// changes its Lite counterpart.
        /// </summary>
        public unsafe double m_fMaxLoss
        {
            get { return m_pMsg->m_fMaxLoss; }
            set { m_pMsg->m_fMaxLoss = value; }
        }
        public unsafe double m_fMaxLossLite
        {
            get { return m_pMsg->m_fMaxLossLite; }
            set { m_pMsg->m_fMaxLossLite = value; }
        }
        public unsafe sbyte m_chMaxLossAction
        {
            get { return m_pMsg->m_chMaxLossAction; }
            set { m_pMsg->m_chMaxLossAction = value; }
        }
        public unsafe double m_fMinBal
        {
            get { return m_pMsg->m_fMinBal; }
            set { m_pMsg->m_fMinBal = value; }
        }
        public unsafe sbyte m_chMinBalAction
        {
            get { return m_pMsg->m_chMinBalAction; }
            set { m_pMsg->m_chMinBalAction = value; }
        }
        public unsafe int m_nStatus
        {
            get { return m_pMsg->m_nStatus; }
            set { m_pMsg->m_nStatus = value; }
        }
        public unsafe int m_nFlags2
        {
            get { return m_pMsg->m_nFlags2; }
            set { m_pMsg->m_nFlags2 = value; }
        }
        public unsafe string m_strNotes
        {
            get { return new string(m_pMsg->m_sNotes.m_strValue.data()); }
        }
        /// <summary>
        /// Despite the Get prefix, this is a stored integer with a setter, not a computation;
        /// reading it does nothing beyond the field read.
        /// </summary>
        public unsafe int m_nGetBuyPower
        {
            get { return m_pMsg->m_nGetBuyPower; }
            set { m_pMsg->m_nGetBuyPower = value; }
        }
        /// <summary>
        /// The Day and Night multipliers and buy-power figures are stored independently, and no
        /// property derives one from another. Changing m_fDayMulti therefore does not recompute
        /// m_fDayBuyPower.
        /// </summary>
        public unsafe double m_fDayMulti
        {
            get { return m_pMsg->m_fDayMulti; }
            set { m_pMsg->m_fDayMulti = value; }
        }
        public unsafe double m_fNightMulti
        {
            get { return m_pMsg->m_fNightMulti; }
            set { m_pMsg->m_fNightMulti = value; }
        }
        public unsafe double m_fDayBuyPower
        {
            get { return m_pMsg->m_fDayBuyPower; }
            set { m_pMsg->m_fDayBuyPower = value; }
        }
        public unsafe double m_fDayBuyPowerLite
        {
            get { return m_pMsg->m_fDayBuyPowerLite; }
            set { m_pMsg->m_fDayBuyPowerLite = value; }
        }
        public unsafe double m_fNightBuyPower
        {
            get { return m_pMsg->m_fNightBuyPower; }
            set { m_pMsg->m_fNightBuyPower = value; }
        }
        public unsafe double m_fNightBuyPowerLite
        {
            get { return m_pMsg->m_fNightBuyPowerLite; }
            set { m_pMsg->m_fNightBuyPowerLite = value; }
        }
        public unsafe int m_nMaxOptionsPos
        {
            get { return m_pMsg->m_nMaxOptionsPos; }
            set { m_pMsg->m_nMaxOptionsPos = value; }
        }
        public unsafe double m_fExchSurplus
        {
            get { return m_pMsg->m_fExchSurplus; }
            set { m_pMsg->m_fExchSurplus = value; }
        }
        public unsafe int m_nFlags3
        {
            get { return m_pMsg->m_nFlags3; }
            set { m_pMsg->m_nFlags3 = value; }
        }
        public unsafe int m_nFlags4
        {
            get { return m_pMsg->m_nFlags4; }
            set { m_pMsg->m_nFlags4 = value; }
        }
        /// <summary>
        /// The Lmp action, threshold and percent are plain stored values; m_nLmpPercent is an int,
        /// so a fractional percentage cannot be held.
        /// </summary>
        public unsafe sbyte m_chLmpAction
        {
            get { return m_pMsg->m_chLmpAction; }
            set { m_pMsg->m_chLmpAction = value; }
        }
        public unsafe int m_nLmpThreshold
        {
            get { return m_pMsg->m_nLmpThreshold; }
            set { m_pMsg->m_nLmpThreshold = value; }
        }
        public unsafe int m_nLmpPercent
        {
            get { return m_pMsg->m_nLmpPercent; }
            set { m_pMsg->m_nLmpPercent = value; }
        }
        /// <summary>
        /// Reads the native m_saBaseCurrency field into a new string; there is no setter.
        /// </summary>
        public unsafe string m_strBaseCurrency
        {
            get { return new string(m_pMsg->m_saBaseCurrency.m_strValue.data()); }
        }
        /// <summary>
        /// No check keeps m_fMinSymPrice below m_fMaxSymPrice; both are stored as given.
        /// </summary>
        public unsafe double m_fMinSymPrice
        {
            get { return m_pMsg->m_fMinSymPrice; }
            set { m_pMsg->m_fMinSymPrice = value; }
        }
        public unsafe double m_fMaxSymPrice
        {
            get { return m_pMsg->m_fMaxSymPrice; }
            set { m_pMsg->m_fMaxSymPrice = value; }
        }
        /// <summary>
        /// Order and quantity caps are 32-bit ints, so nothing above 2,147,483,647 can be
        /// represented. Dollar caps such as m_fMaxDollar are doubles and hold larger amounts.
        /// </summary>
        public unsafe int m_nMaxOpenOrders
        {
            get { return m_pMsg->m_nMaxOpenOrders; }
            set { m_pMsg->m_nMaxOpenOrders = value; }
        }
        public unsafe int m_nMaxOpenOrdersLite
        {
            get { return m_pMsg->m_nMaxOpenOrdersLite; }
            set { m_pMsg->m_nMaxOpenOrdersLite = value; }
        }
        public unsafe int m_nMaxOpenQty
        {
            get { return m_pMsg->m_nMaxOpenQty; }
            set { m_pMsg->m_nMaxOpenQty = value; }
        }
        public unsafe double m_fDayFloatBp
        {
            get { return m_pMsg->m_fDayFloatBp; }
            set { m_pMsg->m_fDayFloatBp = value; }
        }
        public unsafe double m_fNightFloatBp
        {
            get { return m_pMsg->m_fNightFloatBp; }
            set { m_pMsg->m_fNightFloatBp = value; }
        }
        /// <summary>
        /// Percentages are stored exactly as given, with no scaling between a whole-number and a
        /// fractional form.
        /// </summary>
        public unsafe double m_fMaxLossPct
        {
            get { return m_pMsg->m_fMaxLossPct; }
            set { m_pMsg->m_fMaxLossPct = value; }
        }
        public unsafe double m_fMaxLossPctLite
        {
            get { return m_pMsg->m_fMaxLossPctLite; }
            set { m_pMsg->m_fMaxLossPctLite = value; }
        }
        public unsafe int m_nMaxQty
        {
            get { return m_pMsg->m_nMaxQty; }
            set { m_pMsg->m_nMaxQty = value; }
        }
        public unsafe int m_nMaxOptionsQty
        {
            get { return m_pMsg->m_nMaxOptionsQty; }
            set { m_pMsg->m_nMaxOptionsQty = value; }
        }
        public unsafe double m_fMaxDollar
        {
            get { return m_pMsg->m_fMaxDollar; }
            set { m_pMsg->m_fMaxDollar = value; }
        }
        public unsafe double m_fMaxOptionsDollar
        {
            get { return m_pMsg->m_fMaxOptionsDollar; }
            set { m_pMsg->m_fMaxOptionsDollar = value; }
        }
        public unsafe double m_fAwayValue
        {
            get { return m_pMsg->m_fAwayValue; }
            set { m_pMsg->m_fAwayValue = value; }
        }
        public unsafe double m_fOptionsAwayValue
        {
            get { return m_pMsg->m_fOptionsAwayValue; }
            set { m_pMsg->m_fOptionsAwayValue = value; }
        }
        /// <summary>
        /// These unit codes are ints, unlike the sbyte m_chUnit, so they can hold values beyond a
        /// single byte.
        /// </summary>
        public unsafe int m_nAwayUnit
        {
            get { return m_pMsg->m_nAwayUnit; }
            set { m_pMsg->m_nAwayUnit = value; }
        }
        public unsafe int m_nOptionsAwayUnit
        {
            get { return m_pMsg->m_nOptionsAwayUnit; }
            set { m_pMsg->m_nOptionsAwayUnit = value; }
        }
        public unsafe int m_nMinAvgDailyVol
        {
            get { return m_pMsg->m_nMinAvgDailyVol; }
            set { m_pMsg->m_nMinAvgDailyVol = value; }
        }

        /// <summary>
        /// Returns true only when no native record is attached. Callers can test it before touching
        /// any property, since the properties dereference the pointer unchecked.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool isNull()
        {
            return m_pMsg == null;
        }

        // Implementation

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // The same two steps run whether b is true or false. FreeMsg releases the native
            // message, then the finally block passes the same flag on to the base disposal, so
            // base cleanup still runs if FreeMsg throws.
            if (b)
            {
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(false);
                }
        }

    }
}
