/*
 * Gives a read-only view of one native quote record through the public pointer m_pQI, which
 * QuoteRplyMsg sets when it hands out an item. Every property dereferences the pointer without a
 * check, and none has a setter, so values can only change on the native side. The class frees
 * nothing, and callers test IsNull before reading any field.
 */
namespace PelveDex
{
	using System.Runtime.InteropServices;

	public class QuoteItem
	{
		/// <summary>
		/// Public so the reply message can set it. The default constructor leaves it null until it
		/// is assigned.
		/// </summary>
		unsafe public CQuoteItem* m_pQI;
	#region string QuoteItem.m_strSym
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pQI->m_strSym);
			}
		}
	#endregion	// QuoteItem.m_strSym

	#region sbyte QuoteItem.m_chExch
		public unsafe sbyte m_chExch
		{
			get {
				return this.m_pQI->m_chExch;
			}
		}
	#endregion	// QuoteItem.m_chExch

	#region double QuoteItem.m_fLastPrice
		public unsafe double m_fLastPrice
		{
			get {
				return this.m_pQI->m_fLastPrice;
			}
		}
	#endregion	// QuoteItem.m_fLastPrice

	#region int QuoteItem.m_nPriceDisplay
		public unsafe int m_nPriceDisplay
		{
			get {
				return this.m_pQI->m_nPriceDisplay;
			}
		}
	#endregion	// QuoteItem.m_nPriceDisplay

	#region int QuoteItem.m_nAvgVolume
		public unsafe int m_nAvgVolume
		{
			get {
				return this.m_pQI->m_nAvgVolume;
			}
		}
	#endregion	// QuoteItem.m_nAvgVolume

	#region double QuoteItem.m_fBidPrice
		public unsafe double m_fBidPrice
		{
			get {
				return this.m_pQI->m_fBidPrice;
			}
		}
	#endregion	// QuoteItem.m_fBidPrice

	#region double QuoteItem.m_fAskPrice
		public unsafe double m_fAskPrice
		{
			get {
				return this.m_pQI->m_fAskPrice;
			}
		}
	#endregion	// QuoteItem.m_fAskPrice

	#region double QuoteItem.m_fHighPrice
		public unsafe double m_fHighPrice
		{
			get {
				return this.m_pQI->m_fHighPrice;
			}
		}
	#endregion	// QuoteItem.m_fHighPrice

	#region double QuoteItem.m_fLowPrice
		public unsafe double m_fLowPrice
		{
			get {
				return this.m_pQI->m_fLowPrice;
			}
		}
	#endregion	// QuoteItem.m_fLowPrice

	#region double QuoteItem.m_fOpenPrice
		public unsafe double m_fOpenPrice
		{
			get {
				return this.m_pQI->m_fOpenPrice;
			}
		}
	#endregion	// QuoteItem.m_fOpenPrice

	#region double QuoteItem.m_fClosePrice
		public unsafe double m_fClosePrice
		{
			get {
				return this.m_pQI->m_fClosePrice;
			}
		}
	#endregion	// QuoteItem.m_fClosePrice

	#region string QuoteItem.m_strCompanyName
		/// <summary>
		/// Each get copies the native text up to its terminator into a new managed string.
		/// </summary>
		public unsafe string m_strCompanyName
		{
			get {
				return new string(this.m_pQI->m_strCompanyName);
			}
		}
	#endregion	// QuoteItem.m_strCompanyName

	#region bool QuoteItem::IsNull()



		/// <summary>
		/// Note the capital I, unlike PositionItem.isNull. Uses one-byte boolean marshaling and
		/// returns true when no native record is attached.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool IsNull()
		{
			return this.m_pQI == null;
		}
	#endregion	// QuoteItem::IsNull
	}
}
