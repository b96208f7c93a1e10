/*
 * Exposes two native structures to managed code through typed properties: a station maintenance
 * message and a single trade record. StationUpdateMsg holds a pointer to a CStationMaintRqstMsg,
 * and TradeUpdateItem holds a pointer to a CTradeUpdateItem. Scalar properties read and write the
 * native fields in place through that pointer. Each string property copies a native character
 * buffer into a new managed string and has no setter. StationUpdateMsg also keeps managed lists
 * and an entitlement array beside the native struct, and its disposal releases the native message
 * before the base class finishes. TradeUpdateItem only borrows its pointer and frees nothing.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace PelveDex
{
	public unsafe partial class StationUpdateMsg : BaseMsg
	{
		/// <summary>
		/// Every scalar and string property below dereferences this pointer with no null check. It
		/// must point at a live native struct before any property is used, and it must not be read
		/// once the native message has been released.
		/// </summary>
		private unsafe CStationMaintRqstMsg* m_pMsg;
		/// <summary>
		/// These four lists live in managed memory, apart from the native struct. The native-backed
		/// properties never read or write them, and the Dispose path in this class does not touch
		/// them.
		/// </summary>
		public List<String> m_listAcct;
		public List<String> m_listStation;
		public List<string> m_listComm;
		public List<RoutingItem> m_listRouting;
		/// <summary>
		/// A managed array that m_QuoteEntitlements hands out by reference, unlike the masks, which
		/// are copied out of native memory on each read.
		/// </summary>
		public int[] _quoteEntitlements;

		/// <summary>
		/// Single-byte native fields surface as sbyte, so assigning a character needs a cast such
		/// as (sbyte)'A'. A stored byte above 127 reads back negative; for example, 0xC8 (200)
		/// reads as -56.
		/// </summary>
		public sbyte m_chAction { get { return m_pMsg->m_chAction; } set { m_pMsg->m_chAction = value; } }
		/// <summary>
		/// Each string getter builds a new managed string from the native buffer on every read, so
		/// repeated reads allocate again. Because there is no setter, the buffer cannot be changed
		/// through this wrapper.
		/// </summary>
		public String m_strStation { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achStation))); } }
		public String m_strDescription { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achDescription))); } }
		unsafe public String m_strServerId { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achServerId))); } }
		public sbyte m_chTraderType { get { return m_pMsg->m_chTraderType; } set { m_pMsg->m_chTraderType = value; } }
		public sbyte m_chStationType { get { return m_pMsg->m_chStationType; } set { m_pMsg->m_chStationType = value; } }
		public bool m_bAllowAcctMaint { get { return m_pMsg->m_bAllowAcctMaint; } set { m_pMsg->m_bAllowAcctMaint = value; } }
		public String m_strPassword { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achPassword))); } }
		/// <summary>
		/// Numeric setters write straight into the native struct, so a change is seen by anything
		/// else holding the same pointer without a separate copy step.
		/// </summary>
		public int m_nShareLimit { get { return m_pMsg->m_nShareLimit; } set { m_pMsg->m_nShareLimit = value; } }
		public double m_fDollarLimit { get { return m_pMsg->m_fDollarLimit; } set { m_pMsg->m_fDollarLimit = value; } }
		public int m_nStatus { get { return m_pMsg->m_nStatus; } set { m_pMsg->m_nStatus = value; } }
		public sbyte m_chLiteMode { get { return m_pMsg->m_chLiteMode; } set { m_pMsg->m_chLiteMode = value; } }
		/// <summary>
		/// Returns the field's own array, not a copy, so an element changed by one caller is what
		/// later readers of this property see.
		/// </summary>
		public int[] m_QuoteEntitlements { get { return _quoteEntitlements; } }
		/// <summary>
		/// Builds a fresh four-element array on each read. Writing into the returned array has no
		/// effect on the native message, and two reads give two distinct arrays whose contents
		/// match unless the native values changed in between.
		/// </summary>
		public int[] m_QuoteEntitlementMasks
		{
			get
			{
				int[]		masks = new int[4];

				// Indexing a fixed native buffer is not bounds-checked, so these four fixed reads
				// assume the native array holds at least four ints.
				masks[0] = m_pMsg->m_QuoteEntitlementMasks[0];
				masks[1] = m_pMsg->m_QuoteEntitlementMasks[1];
				masks[2] = m_pMsg->m_QuoteEntitlementMasks[2];
				masks[3] = m_pMsg->m_QuoteEntitlementMasks[3];

				return masks;
			}
		}
		/// <summary>
		/// The eight feature words, m_nFeatures through m_nFeatures8, are separate native ints read
		/// and written as they are. No bits are combined, shifted or checked here.
		/// </summary>
		public int m_nFeatures { get { return m_pMsg->m_nFeatures; } set { m_pMsg->m_nFeatures = value; } }
		public int m_nFeatures2 { get { return m_pMsg->m_nFeatures2; } set { m_pMsg->m_nFeatures2 = value; } }
		public int m_nFeatures3 { get { return m_pMsg->m_nFeatures3; } set { m_pMsg->m_nFeatures3 = value; } }
		public int m_nFeatures4 { get { return m_pMsg->m_nFeatures4; } set { m_pMsg->m_nFeatures4 = value; } }
		public int m_nFeatures5 { get { return m_pMsg->m_nFeatures5; } set { m_pMsg->m_nFeatures5 = value; } }
		public int m_nFeatures6 { get { return m_pMsg->m_nFeatures6; } set { m_pMsg->m_nFeatures6 = value; } }
		public int m_nFeatures7 { get { return m_pMsg->m_nFeatures7; } set { m_pMsg->m_nFeatures7 = value; } }
		public int m_nFeatures8 { get { return m_pMsg->m_nFeatures8; } set { m_pMsg->m_nFeatures8 = value; } }
		public bool m_bChart { get { return m_pMsg->m_bChart; } set { m_pMsg->m_bChart = value; } }
		/// <summary>
		/// Dates come back exactly as stored in the native buffer, with no parsing or validation in
		/// this wrapper.
		/// </summary>
		public String m_strExpireDate { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achExpireDate))); } }
		public String m_strExpireDateLite { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achExpireDateLite))); } }
		public String m_strExpireDateScanner { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achExpireDateScanner))); } }
		/// <summary>
		/// The five m_bNo flags are plain native booleans; the wrapper attaches no behavior or
		/// cross-checks to them.
		/// </summary>
		public bool m_bNoAcct { get { return m_pMsg->m_bNoAcct; } set { m_pMsg->m_bNoAcct = value; } }
		public bool m_bNoStation { get { return m_pMsg->m_bNoStation; } set { m_pMsg->m_bNoStation = value; } }
		public bool m_bNoDest { get { return m_pMsg->m_bNoDest; } set { m_pMsg->m_bNoDest = value; } }
		public bool m_bNoComm { get { return m_pMsg->m_bNoComm; } set { m_pMsg->m_bNoComm = value; } }
		public bool m_bNoLoginServer { get { return m_pMsg->m_bNoLoginServer; } set { m_pMsg->m_bNoLoginServer = value; } }
		/// <summary>
		/// The field mask and the eight feature masks are independent native ints. Setting a
		/// feature word does not update its mask, and setting a mask does not touch its feature
		/// word, so a caller that needs both must set both.
		/// </summary>
		public int m_nFieldMask { get { return m_pMsg->m_nFieldMask; } set { m_pMsg->m_nFieldMask = value; } }
		public int m_nFeaturesMask { get { return m_pMsg->m_nFeaturesMask; } set { m_pMsg->m_nFeaturesMask = value; } }
		public int m_nFeaturesMask2 { get { return m_pMsg->m_nFeaturesMask2; } set { m_pMsg->m_nFeaturesMask2 = value; } }
		public int m_nFeaturesMask3 { get { return m_pMsg->m_nFeaturesMask3; } set { m_pMsg->m_nFeaturesMask3 = value; } }
		public int m_nFeaturesMask4 { get { return m_pMsg->m_nFeaturesMask4; } set { m_pMsg->m_nFeaturesMask4 = value; } }
		public int m_nFeaturesMask5 { get { return m_pMsg->m_nFeaturesMask5; } set { m_pMsg->m_nFeaturesMask5 = value; } }
		public int m_nFeaturesMask6 { get { return m_pMsg->m_nFeaturesMask6; } set { m_pMsg->m_nFeaturesMask6 = value; } }
		public int m_nFeaturesMask7 { get { return m_pMsg->m_nFeaturesMask7; } set { m_pMsg->m_nFeaturesMask7 = value; } }
		public int m_nFeaturesMask8 { get { return m_pMsg->m_nFeaturesMask8; } set { m_pMsg->m_nFeaturesMask8 = value; } }
		/// <summary>
		/// Notes, firm codes, the large trader id and the contact strings below all follow the same
		/// read-only copy rule as the other string properties.
		/// </summary>
		public String m_strNotes { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achNotes))); } }
		public int m_nSymbolLimit { get { return m_pMsg->m_nSymbolLimit; } set { m_pMsg->m_nSymbolLimit = value; } }
		public int m_nSymbolLimitLite { get { return m_pMsg->m_nSymbolLimitLite; } set { m_pMsg->m_nSymbolLimitLite = value; } }
		public String m_strFirm { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achFirm))); } }
		public String m_strFirm2 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achFirm2))); } }
		public String m_strFirm3 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achFirm3))); } }
		public String m_strFirm4 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achFirm4))); } }
		public String m_strFirm5 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achFirm5))); } }
		public String m_strLargeTraderId { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achLargeTraderId))); } }
		public int m_nMaxWndPerType { get { return m_pMsg->m_nMaxWndPerType; } set { m_pMsg->m_nMaxWndPerType = value; } }
		public sbyte m_chTaxCode { get { return m_pMsg->m_chTaxCode; } set { m_pMsg->m_chTaxCode = value; } }
		public String m_strName { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achName))); } }
		public String m_strEmail { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achEmail))); } }
		public String m_strCity { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achCity))); } }
		public String m_strState { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achState))); } }
		public String m_strCountry { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achCountry))); } }
		/// <summary>
		/// Region flags and their mask are two independent native ints, paired the same way as the
		/// feature words and feature masks above.
		/// </summary>
		public int m_nRegionFlags { get { return m_pMsg->m_nRegionFlags; } set { m_pMsg->m_nRegionFlags = value; } }
		public int m_nRegionFlagsMask { get { return m_pMsg->m_nRegionFlagsMask; } set { m_pMsg->m_nRegionFlagsMask = value; } }
		public String m_strUser1 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achUser1))); } }
		public String m_strUser2 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achUser2))); } }
		public String m_strUser3 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achUser3))); } }
		public String m_strUser4 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achUser4))); } }
		public String m_strUser5 { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achUser5))); } }

		/// <summary>
		/// Private helper that only runs FreeMsg; it is called from the protected override so
		/// that native cleanup happens before the base class disposes.
		/// </summary>
		private void DestroyMsg()
		{
			FreeMsg();
		}

		/// <summary>
		/// This attribute lets the try and finally see corrupted-state exceptions from native code,
		/// so base.Dispose still runs when FreeMsg faults.
		/// </summary>
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		override protected void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			try
			{
				// FreeMsg runs first so that native resources are released while this wrapper is
				// still intact.
				DestroyMsg();
			}

			finally
			{
				// Inside finally so that base disposal runs even if FreeMsg throws.
				base.Dispose(b);
			}
		}
	}

	/// <summary>
	/// Wraps a borrowed pointer to one native trade record. The class has no Dispose and calls
	/// nothing that frees memory, so the record is not released by this class and an item must not
	/// be read after its source memory is gone.
	/// </summary>
	public unsafe class TradeUpdateItem
	{
		/// <summary>
		/// The field is public so the reply message can set it right after construction. A new item
		/// starts with a null pointer, and every property below dereferences it unchecked, so
		/// callers should test isNull before reading.
		/// </summary>
		public unsafe CTradeUpdateItem* m_pItem;

		/// <summary>
		/// As in the station message, single-byte codes are sbyte, so character assignments need a
		/// cast and values above 127 read negative.
		/// </summary>
		public sbyte m_chInstrument { get { return m_pItem->m_chInstrument; } set { m_pItem->m_chInstrument = value; } }
		/// <summary>
		/// Each string getter copies the native buffer into a new managed string on every read and
		/// offers no setter.
		/// </summary>
		public String m_strStation { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achStation))); } }
		public String m_strAcct { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achAcct))); } }
		public int m_nSeqNo { get { return m_pItem->m_nSeqNo; } set { m_pItem->m_nSeqNo = value; } }
		public String m_strClOrdId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achClOrdId))); } }
		public String m_strExchClOrdId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExchClOrdId))); } }
		public String m_strExchOrderId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExchOrderId))); } }
		public String m_strExchOrderId2 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExchOrderId2))); } }
		public String m_strExchExecId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExchExecId))); } }
		public sbyte m_chSide { get { return m_pItem->m_chSide; } set { m_pItem->m_chSide = value; } }
		/// <summary>
		/// Quantities and prices are written straight into the native record, so setting m_nLvsQty
		/// or m_fExecPrice here changes the record itself, not a local copy.
		/// </summary>
		public int m_nQty { get { return m_pItem->m_nQty; } set { m_pItem->m_nQty = value; } }
		public int m_nLvsQty { get { return m_pItem->m_nLvsQty; } set { m_pItem->m_nLvsQty = value; } }
		public String m_strSym { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achSym))); } }
		public double m_fExecPrice { get { return m_pItem->m_fExecPrice; } set { m_pItem->m_fExecPrice = value; } }
		public double m_fLmtPrice { get { return m_pItem->m_fLmtPrice; } set { m_pItem->m_fLmtPrice = value; } }
		public double m_fStpPrice { get { return m_pItem->m_fStpPrice; } set { m_pItem->m_fStpPrice = value; } }
		public int m_nPriceType { get { return m_pItem->m_nPriceType; } set { m_pItem->m_nPriceType = value; } }
		public sbyte m_chTif { get { return m_pItem->m_chTif; } set { m_pItem->m_chTif = value; } }
		public int m_nTifSeconds { get { return m_pItem->m_nTifSeconds; } set { m_pItem->m_nTifSeconds = value; } }
		/// <summary>
		/// Time and date strings are returned exactly as stored, with no parsing, time zone
		/// handling or validation.
		/// </summary>
		public String m_strGoodTilDate { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achGoodTilDate))); } }
		public String m_strExecInst { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExecInst))); } }
		public sbyte m_chAcctType { get { return m_pItem->m_chAcctType; } set { m_pItem->m_chAcctType = value; } }
		public String m_strDest { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achDest))); } }
		public String m_strExecBroker { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achExecBroker))); } }
		public String m_strSpecialist { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achSpecialist))); } }
		public String m_strContra { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achContra))); } }
		public sbyte m_chSource { get { return m_pItem->m_chSource; } set { m_pItem->m_chSource = value; } }
		public bool m_bPossDupe { get { return m_pItem->m_bPossDupe; } set { m_pItem->m_bPossDupe = value; } }
		public String m_strOrderTime { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achOrderTime))); } }
		public String m_strTradeTime { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achTradeTime))); } }
		public String m_strUpdateTime { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUpdateTime))); } }
		public int m_nOrderRecordId { get { return m_pItem->m_nOrderRecordId; } set { m_pItem->m_nOrderRecordId = value; } }
		public int m_nRecordId { get { return m_pItem->m_nRecordId; } set { m_pItem->m_nRecordId = value; } }
		public bool m_bClear { get { return m_pItem->m_bClear; } set { m_pItem->m_bClear = value; } }
		public bool m_bEcnFee { get { return m_pItem->m_bEcnFee; } set { m_pItem->m_bEcnFee = value; } }
		public sbyte m_chBillNoBill { get { return m_pItem->m_chBillNoBill; } set { m_pItem->m_chBillNoBill = value; } }
		public int m_nFlags { get { return m_pItem->m_nFlags; } set { m_pItem->m_nFlags = value; } }
		public int m_nUserData { get { return m_pItem->m_nUserData; } set { m_pItem->m_nUserData = value; } }
		public double m_fDiscretion { get { return m_pItem->m_fDiscretion; } set { m_pItem->m_fDiscretion = value; } }
		public double m_fPegDiff { get { return m_pItem->m_fPegDiff; } set { m_pItem->m_fPegDiff = value; } }
		public sbyte m_chCommType { get { return m_pItem->m_chCommType; } set { m_pItem->m_chCommType = value; } }
		public double m_fCommRate { get { return m_pItem->m_fCommRate; } set { m_pItem->m_fCommRate = value; } }
		public String m_strCommName { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achCommName))); } }
		public bool m_bCoverPos { get { return m_pItem->m_bCoverPos; } set { m_pItem->m_bCoverPos = value; } }
		public int m_nCoverQty { get { return m_pItem->m_nCoverQty; } set { m_pItem->m_nCoverQty = value; } }
		public String m_strOrderCreator { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achOrderCreator))); } }
		public sbyte m_chLiquidity { get { return m_pItem->m_chLiquidity; } set { m_pItem->m_chLiquidity = value; } }
		public String m_strNativeLiq { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achNativeLiq))); } }
		public String m_strEcnFlag { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achEcnFlag))); } }
		public double m_fEcnFee { get { return m_pItem->m_fEcnFee; } set { m_pItem->m_fEcnFee = value; } }
		public String m_strBatchId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achBatchId))); } }
		public String m_strStrategy { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achStrategy))); } }
		public int m_nAllocId { get { return m_pItem->m_nAllocId; } set { m_pItem->m_nAllocId = value; } }
		public String m_strAcronym { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achAcronym))); } }
		public int m_nFlags2 { get { return m_pItem->m_nFlags2; } set { m_pItem->m_nFlags2 = value; } }
		public String m_strLocateBroker { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achLocateBroker))); } }
		public String m_strGiveup { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achGiveup))); } }
		public String m_strBasketName { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achBasketName))); } }
		public int m_nBasketRecordId { get { return m_pItem->m_nBasketRecordId; } set { m_pItem->m_nBasketRecordId = value; } }
		public String m_strUser1 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUser1))); } }
		public String m_strUser2 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUser2))); } }
		public String m_strUser3 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUser3))); } }
		public String m_strUser4 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUser4))); } }
		public String m_strUser5 { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUser5))); } }
		public String m_strLastMkt { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achLastMkt))); } }
		public String m_strUnderlying { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achUnderlying))); } }
		public String m_strMaturity { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achMaturity))); } }
		public double m_fStrikePrice { get { return m_pItem->m_fStrikePrice; } set { m_pItem->m_fStrikePrice = value; } }
		public sbyte m_chOpenClose { get { return m_pItem->m_chOpenClose; } set { m_pItem->m_chOpenClose = value; } }
		public sbyte m_chPutCall { get { return m_pItem->m_chPutCall; } set { m_pItem->m_chPutCall = value; } }
		public sbyte m_chCoverUncover { get { return m_pItem->m_chCoverUncover; } set { m_pItem->m_chCoverUncover = value; } }
		public String m_strSpreadId { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achSpreadId))); } }
		public String m_strCurrency { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achCurrency))); } }
		public String m_strSettCurrency { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achSettCurrency))); } }
		public String m_strFutSettDate { get { return new String(NativeMsg.GetStringBuffer(&(m_pItem->m_achFutSettDate))); } }
		public double m_fSettCurrAmt { get { return m_pItem->m_fSettCurrAmt; } set { m_pItem->m_fSettCurrAmt = value; } }
		/// <summary>
		/// The reply's Get methods always return a non-null wrapper object. A null pointer from
		/// NativeMsg therefore shows up only here, never as a null item, and this method is the
		/// only way to detect it without dereferencing.
		/// </summary>
		unsafe public bool isNull()
		{
			if (m_pItem == null)
				return true;
			else
				return false;
		}
	};
}
