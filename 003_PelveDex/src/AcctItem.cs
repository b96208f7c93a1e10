/*
 * Exposes one native account record through a managed object. Every property reads or writes the
 * matching field of the struct that m_pItem points to, so no values are copied into the object and
 * writes take effect in native memory at once. Numeric, single-byte and Boolean fields have
 * getters and setters; text fields have getters only and yield a new string on each read.
 * AcctRplyMsg.GetFirstAcct and GetNextAcct create instances and set m_pItem, and isNull is the
 * check to make before using any other member.
 */
using System;

namespace PelveDex
{
    unsafe public class AcctItem
    {
        /// <summary>
        /// Set by AcctRplyMsg.GetFirstAcct or GetNextAcct, or by any caller. Every property below
        /// dereferences it, so it has to point at a live native record for as long as the wrapper
        /// is used.
        /// </summary>
        public CAcctItem* m_pItem;

        /// <summary>
        /// Text properties have getters only. Each read copies the native characters into a new
        /// managed string, so edits to that string never reach the native record, and two reads
        /// give two separate string objects.
        /// </summary>
        unsafe public string m_strAcct { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szAcct))); } }
        unsafe public string m_strDescription { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szDescription))); } }
        unsafe public string m_strGroupId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szGroupId))); } }
        unsafe public string m_strServerId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szServerId))); } }
        unsafe public string m_strBoAcct { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szBoAcct))); } }
        /// <summary>
        /// Single-byte native characters appear as SByte, so a byte above 127 reads as a negative
        /// number. Cast to char or byte to compare with a character code; setters write the signed
        /// byte unchanged.
        /// </summary>
        unsafe public SByte m_chAcctType { get { return m_pItem->m_chAcctType; } set { m_pItem->m_chAcctType = value; } }
        unsafe public SByte m_chAcctClass { get { return m_pItem->m_chAcctClass; } set { m_pItem->m_chAcctClass = value; } }
        unsafe public SByte m_chOrigin { get { return m_pItem->m_chOrigin; } set { m_pItem->m_chOrigin = value; } }
        unsafe public SByte m_chOatsAcctType { get { return m_pItem->m_chOatsAcctType; } set { m_pItem->m_chOatsAcctType = value; } }
        /// <summary>
        /// Int32 and Double setters write straight into the native struct with no range or sign
        /// check. Any value, including a negative number or NaN, is stored as given and seen by
        /// anything else reading that record.
        /// </summary>
        unsafe public Int32 m_nShortSaleEnforcement { get { return m_pItem->m_nShortSaleEnforcement; } set { m_pItem->m_nShortSaleEnforcement = value; } }
        unsafe public Int32 m_nLongSaleEnforcement { get { return m_pItem->m_nLongSaleEnforcement; } set { m_pItem->m_nLongSaleEnforcement = value; } }
        unsafe public Double m_fExposureLmt { get { return m_pItem->m_fExposureLmt; } set { m_pItem->m_fExposureLmt = value; } }
        /// <summary>
        /// Boolean properties pass the struct's field through unchanged in both directions.
        /// </summary>
        unsafe public Boolean m_bExemptHardToBorrow { get { return m_pItem->m_bExemptHardToBorrow; } set { m_pItem->m_bExemptHardToBorrow = value; } }
        unsafe public string m_strClearId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szClearId))); } }
        unsafe public string m_strBoGroupId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szBoGroupId))); } }
        unsafe public string m_strAggregateId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szAggregateId))); } }
        /// <summary>
        /// Read as a bit set, Utils.IsFlagSet(n, m_nFlags) tests bit n; for example, n = 2 with
        /// m_nFlags = 6 gives (4 &amp; 6) != 0, which is true. Setting the property replaces the
        /// whole word, so to change one bit, read the value, modify it and write it back.
        /// </summary>
        unsafe public Int32 m_nFlags { get { return m_pItem->m_nFlags; } set { m_pItem->m_nFlags = value; } }
        unsafe public SByte m_chLiteMode { get { return m_pItem->m_chLiteMode; } set { m_pItem->m_chLiteMode = value; } }
        unsafe public string m_strCommName { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szCommName))); } }
        /// <summary>
        /// The unprefixed rate, unit, min, max and addition fields and the Options-prefixed set
        /// further down are separate struct fields, so writing one set never changes the other.
        /// </summary>
        unsafe public Double m_fRate { get { return m_pItem->m_fRate; } set { m_pItem->m_fRate = value; } }
        unsafe public SByte m_chUnit { get { return m_pItem->m_chUnit; } set { m_pItem->m_chUnit = value; } }
        /// <summary>
        /// Nothing here keeps m_fMin at or below m_fMax. Each setter accepts its value alone, so a
        /// pair can end up out of order.
        /// </summary>
        unsafe public Double m_fMin { get { return m_pItem->m_fMin; } set { m_pItem->m_fMin = value; } }
        unsafe public Double m_fMax { get { return m_pItem->m_fMax; } set { m_pItem->m_fMax = value; } }
        unsafe public Double m_fAddition { get { return m_pItem->m_fAddition; } set { m_pItem->m_fAddition = value; } }
        unsafe public Boolean m_bPassThru { get { return m_pItem->m_bPassThru; } set { m_pItem->m_bPassThru = value; } }
        unsafe public string m_strOptionsCommName { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szOptionsCommName))); } }
        unsafe public Double m_fOptionsRate { get { return m_pItem->m_fOptionsRate; } set { m_pItem->m_fOptionsRate = value; } }
        unsafe public SByte m_chOptionsUnit { get { return m_pItem->m_chOptionsUnit; } set { m_pItem->m_chOptionsUnit = value; } }
        unsafe public Double m_fOptionsMin { get { return m_pItem->m_fOptionsMin; } set { m_pItem->m_fOptionsMin = value; } }
        unsafe public Double m_fOptionsMax { get { return m_pItem->m_fOptionsMax; } set { m_pItem->m_fOptionsMax = value; } }
        unsafe public Double m_fOptionsAddition { get { return m_pItem->m_fOptionsAddition; } set { m_pItem->m_fOptionsAddition = value; } }
        unsafe public Boolean m_bCarryOverPosition { get { return m_pItem->m_bCarryOverPosition; } set { m_pItem->m_bCarryOverPosition = value; } }
        unsafe public Double m_fNetLiq { get { return m_pItem->m_fNetLiq; } set { m_pItem->m_fNetLiq = value; } }
        unsafe public Double m_fMaintExcess { get { return m_pItem->m_fMaintExcess; } set { m_pItem->m_fMaintExcess = value; } }
        unsafe public string m_strUser1 { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUser1))); } }
        unsafe public string m_strUser2 { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUser2))); } }
        unsafe public string m_strUser3 { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUser3))); } }
        unsafe public string m_strUser4 { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUser4))); } }
        unsafe public string m_strUser5 { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUser5))); } }
        unsafe public Double m_fEquity { get { return m_pItem->m_fEquity; } set { m_pItem->m_fEquity = value; } }
        unsafe public SByte m_chInstrument { get { return m_pItem->m_chInstrument; } set { m_pItem->m_chInstrument = value; } }
        /// <summary>
        /// Update time, process and address are read-only text like the other strings, and this
        /// wrapper offers no way to write them.
        /// </summary>
        unsafe public string m_strUpdateTime { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUpdateTime))); } }
        unsafe public string m_strUpdatePid { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUpdatePid))); } }
        unsafe public string m_strUpdateIp { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szUpdateIp))); } }
        /// <summary>
        /// Writable like the other numbers; nothing here increments it or checks it.
        /// </summary>
        unsafe public Int32 m_nSeqNo { get { return m_pItem->m_nSeqNo; } set { m_pItem->m_nSeqNo = value; } }
        unsafe public Double m_fMaxLoss { get { return m_pItem->m_fMaxLoss; } set { m_pItem->m_fMaxLoss = value; } }
        /// <summary>
        /// Each Lite field is its own struct field beside its full counterpart, and the wrapper
        /// links no pair. Updating m_fMaxLoss leaves m_fMaxLossLite as it was.
        /// </summary>
        unsafe public Double m_fMaxLossLite { get { return m_pItem->m_fMaxLossLite; } set { m_pItem->m_fMaxLossLite = value; } }
        unsafe public SByte m_chMaxLossAction { get { return m_pItem->m_chMaxLossAction; } set { m_pItem->m_chMaxLossAction = value; } }
        unsafe public Double m_fMinBal { get { return m_pItem->m_fMinBal; } set { m_pItem->m_fMinBal = value; } }
        unsafe public SByte m_chMinBalAction { get { return m_pItem->m_chMinBalAction; } set { m_pItem->m_chMinBalAction = value; } }
        unsafe public Int32 m_nStatus { get { return m_pItem->m_nStatus; } set { m_pItem->m_nStatus = value; } }
        /// <summary>
        /// m_nFlags2, m_nFlags3 and m_nFlags4 are separate 32-bit words. Utils.IsFlagSet works on
        /// one word at a time, so a bit number counts within the chosen word.
        /// </summary>
        unsafe public Int32 m_nFlags2 { get { return m_pItem->m_nFlags2; } set { m_pItem->m_nFlags2 = value; } }
        unsafe public string m_strNotes { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szNotes))); } }
        unsafe public Int32 m_nGetBuyPower { get { return m_pItem->m_nGetBuyPower; } set { m_pItem->m_nGetBuyPower = value; } }
        /// <summary>
        /// Day and night values are independent fields. No property here picks between them or
        /// derives one from the other; for example, setting m_fDayMulti does not recompute
        /// m_fDayBuyPower.
        /// </summary>
        unsafe public Double m_fDayMulti { get { return m_pItem->m_fDayMulti; } set { m_pItem->m_fDayMulti = value; } }
        unsafe public Double m_fNightMulti { get { return m_pItem->m_fNightMulti; } set { m_pItem->m_fNightMulti = value; } }
        unsafe public Double m_fDayBuyPower { get { return m_pItem->m_fDayBuyPower; } set { m_pItem->m_fDayBuyPower = value; } }
        unsafe public Double m_fDayBuyPowerLite { get { return m_pItem->m_fDayBuyPowerLite; } set { m_pItem->m_fDayBuyPowerLite = value; } }
        unsafe public Double m_fNightBuyPower { get { return m_pItem->m_fNightBuyPower; } set { m_pItem->m_fNightBuyPower = value; } }
        unsafe public Double m_fNightBuyPowerLite { get { return m_pItem->m_fNightBuyPowerLite; } set { m_pItem->m_fNightBuyPowerLite = value; } }
        unsafe public Int32 m_nMaxOptionsPos { get { return m_pItem->m_nMaxOptionsPos; } set { m_pItem->m_nMaxOptionsPos = value; } }
        unsafe public Double m_fExchSurplus { get { return m_pItem->m_fExchSurplus; } set { m_pItem->m_fExchSurplus = value; } }
        unsafe public Int32 m_nFlags3 { get { return m_pItem->m_nFlags3; } set { m_pItem->m_nFlags3 = value; } }
        unsafe public Int32 m_nFlags4 { get { return m_pItem->m_nFlags4; } set { m_pItem->m_nFlags4 = value; } }
        unsafe public SByte m_chLmpAction { get { return m_pItem->m_chLmpAction; } set { m_pItem->m_chLmpAction = value; } }
        unsafe public Int32 m_nLmpThreshold { get { return m_pItem->m_nLmpThreshold; } set { m_pItem->m_nLmpThreshold = value; } }
        unsafe public Int32 m_nLmpPercent { get { return m_pItem->m_nLmpPercent; } set { m_pItem->m_nLmpPercent = value; } }
        unsafe public string m_strBaseCurrency { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szBaseCurrency))); } }
        /// <summary>
        /// As with m_fMin and m_fMax, nothing checks that m_fMinSymPrice stays at or below
        /// m_fMaxSymPrice.
        /// </summary>
        unsafe public Double m_fMinSymPrice { get { return m_pItem->m_fMinSymPrice; } set { m_pItem->m_fMinSymPrice = value; } }
        unsafe public Double m_fMaxSymPrice { get { return m_pItem->m_fMaxSymPrice; } set { m_pItem->m_fMaxSymPrice = value; } }
        unsafe public Int32 m_nMaxOpenOrders { get { return m_pItem->m_nMaxOpenOrders; } set { m_pItem->m_nMaxOpenOrders = value; } }
        unsafe public Int32 m_nMaxOpenOrdersLite { get { return m_pItem->m_nMaxOpenOrdersLite; } set { m_pItem->m_nMaxOpenOrdersLite = value; } }
        unsafe public Int32 m_nMaxOpenQty { get { return m_pItem->m_nMaxOpenQty; } set { m_pItem->m_nMaxOpenQty = value; } }
        unsafe public Double m_fDayFloatBp { get { return m_pItem->m_fDayFloatBp; } set { m_pItem->m_fDayFloatBp = value; } }
        unsafe public Double m_fNightFloatBp { get { return m_pItem->m_fNightFloatBp; } set { m_pItem->m_fNightFloatBp = value; } }
        unsafe public Double m_fMaxLossPct { get { return m_pItem->m_fMaxLossPct; } set { m_pItem->m_fMaxLossPct = value; } }
        unsafe public Double m_fMaxLossPctLite { get { return m_pItem->m_fMaxLossPctLite; } set { m_pItem->m_fMaxLossPctLite = value; } }
        unsafe public Int32 m_nMaxQty { get { return m_pItem->m_nMaxQty; } set { m_pItem->m_nMaxQty = value; } }
        unsafe public Int32 m_nMaxOptionsQty { get { return m_pItem->m_nMaxOptionsQty; } set { m_pItem->m_nMaxOptionsQty = value; } }
        unsafe public Double m_fMaxDollar { get { return m_pItem->m_fMaxDollar; } set { m_pItem->m_fMaxDollar = value; } }
        unsafe public Double m_fMaxOptionsDollar { get { return m_pItem->m_fMaxOptionsDollar; } set { m_pItem->m_fMaxOptionsDollar = value; } }
        unsafe public Double m_fAwayValue { get { return m_pItem->m_fAwayValue; } set { m_pItem->m_fAwayValue = value; } }
        unsafe public Double m_fOptionsAwayValue { get { return m_pItem->m_fOptionsAwayValue; } set { m_pItem->m_fOptionsAwayValue = value; } }
        unsafe public Int32 m_nAwayUnit { get { return m_pItem->m_nAwayUnit; } set { m_pItem->m_nAwayUnit = value; } }
        unsafe public Int32 m_nOptionsAwayUnit { get { return m_pItem->m_nOptionsAwayUnit; } set { m_pItem->m_nOptionsAwayUnit = value; } }
        unsafe public Int32 m_nMinAvgDailyVol { get { return m_pItem->m_nMinAvgDailyVol; } set { m_pItem->m_nMinAvgDailyVol = value; } }
        unsafe public Double m_fSMA { get { return m_pItem->m_fSMA; } set { m_pItem->m_fSMA = value; } }
        unsafe public Double m_fCashAvailable { get { return m_pItem->m_fCashAvailable; } set { m_pItem->m_fCashAvailable = value; } }

        /// <summary>
        /// Tests only whether m_pItem is null. Every other member dereferences it, so check this
        /// first on an item returned by the reply's iterators.
        /// </summary>
        unsafe public Boolean isNull() { return (m_pItem == null); }
    }
}
