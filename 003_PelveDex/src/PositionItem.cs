/*
 * Gives managed read and write access to one native position record through the public pointer
 * m_pItem, which is set from outside; PositionRplyMsg sets it while iterating. Account, symbol and
 * locate broker text are read-only copies. Counts, dollar amounts, costs, margin values and flags
 * are read from and written straight into the native record. The class has no release logic, so
 * whatever supplied the pointer must keep the memory alive. Check isNull before touching any
 * property.
 */
namespace PelveDex
{
	using System.Runtime.InteropServices;

	public class PositionItem
	{
		/// <summary>
		/// Public and not checked by any accessor: a null or stale value makes every property below
		/// dereference invalid memory.
		/// </summary>
		unsafe public CPositionItem* m_pItem;
	#region sbyte PositionItem.m_chInstrument
		/// <summary>
		/// A single signed byte copied straight from the native record; the setter writes back
		/// whatever value it is given.
		/// </summary>
		public unsafe sbyte m_chInstrument
		{
			get {
				return this.m_pItem->m_chInstrument;
			}

			set {
				this.m_pItem->m_chInstrument = value;
			}
		}
	#endregion	// PositionItem.m_chInstrument

	#region string PositionItem.m_strAcct
		/// <summary>
		/// Read-only from managed code. Each get builds a new managed string from the native text
		/// up to its terminating zero, so repeated reads allocate, and a change to the native
		/// buffer shows on the next read.
		/// </summary>
		public unsafe string m_strAcct
		{
			get {
				return new string(this.m_pItem->m_strAcct);
			}
		}
	#endregion	// PositionItem.m_strAcct

	#region string PositionItem.m_strSym
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pItem->m_strSym);
			}
		}
	#endregion	// PositionItem.m_strSym

	#region int PositionItem.m_nSharesBot
		/// <summary>
		/// The bought and sold counts are separate native ints, mirrored one-to-one. No derived
		/// value such as a difference is computed here.
		/// </summary>
		public unsafe int m_nSharesBot
		{
			get {
				return this.m_pItem->m_nSharesBot;
			}

			set {
				this.m_pItem->m_nSharesBot = value;
			}
		}
	#endregion	// PositionItem.m_nSharesBot

	#region int PositionItem.m_nSharesSld
		public unsafe int m_nSharesSld
		{
			get {
				return this.m_pItem->m_nSharesSld;
			}

			set {
				this.m_pItem->m_nSharesSld = value;
			}
		}
	#endregion	// PositionItem.m_nSharesSld

	#region int PositionItem.m_nTicketsBot
		public unsafe int m_nTicketsBot
		{
			get {
				return this.m_pItem->m_nTicketsBot;
			}

			set {
				this.m_pItem->m_nTicketsBot = value;
			}
		}
	#endregion	// PositionItem.m_nTicketsBot

	#region int PositionItem.m_nTicketsSld
		public unsafe int m_nTicketsSld
		{
			get {
				return this.m_pItem->m_nTicketsSld;
			}

			set {
				this.m_pItem->m_nTicketsSld = value;
			}
		}
	#endregion	// PositionItem.m_nTicketsSld

	#region double PositionItem.m_fDollarsBot
		/// <summary>
		/// Doubles pass through exactly as stored, with no rounding or scaling in this wrapper.
		/// </summary>
		public unsafe double m_fDollarsBot
		{
			get {
				return this.m_pItem->m_fDollarsBot;
			}

			set {
				this.m_pItem->m_fDollarsBot = value;
			}
		}
	#endregion	// PositionItem.m_fDollarsBot

	#region double PositionItem.m_fDollarsSld
		public unsafe double m_fDollarsSld
		{
			get {
				return this.m_pItem->m_fDollarsSld;
			}

			set {
				this.m_pItem->m_fDollarsSld = value;
			}
		}
	#endregion	// PositionItem.m_fDollarsSld

	#region double PositionItem.m_fReal
		public unsafe double m_fReal
		{
			get {
				return this.m_pItem->m_fReal;
			}

			set {
				this.m_pItem->m_fReal = value;
			}
		}
	#endregion	// PositionItem.m_fReal

	#region double PositionItem.m_fPositionCost
		public unsafe double m_fPositionCost
		{
			get {
				return this.m_pItem->m_fPositionCost;
			}

			set {
				this.m_pItem->m_fPositionCost = value;
			}
		}
	#endregion	// PositionItem.m_fPositionCost

	#region double PositionItem.m_fDayPositionCost
		public unsafe double m_fDayPositionCost
		{
			get {
				return this.m_pItem->m_fDayPositionCost;
			}

			set {
				this.m_pItem->m_fDayPositionCost = value;
			}
		}
	#endregion	// PositionItem.m_fDayPositionCost

	#region int PositionItem.m_nRecordId
		/// <summary>
		/// Writing the record id changes only this native field. Nothing here ties it to the item's
		/// place in a reply.
		/// </summary>
		public unsafe int m_nRecordId
		{
			get {
				return this.m_pItem->m_nRecordId;
			}

			set {
				this.m_pItem->m_nRecordId = value;
			}
		}
	#endregion	// PositionItem.m_nRecordId

	#region int PositionItem.m_nOpeningPosition
		public unsafe int m_nOpeningPosition
		{
			get {
				return this.m_pItem->m_nOpeningPosition;
			}

			set {
				this.m_pItem->m_nOpeningPosition = value;
			}
		}
	#endregion	// PositionItem.m_nOpeningPosition

	#region int PositionItem.m_nDayOpeningPos
		public unsafe int m_nDayOpeningPos
		{
			get {
				return this.m_pItem->m_nDayOpeningPos;
			}

			set {
				this.m_pItem->m_nDayOpeningPos = value;
			}
		}
	#endregion	// PositionItem.m_nDayOpeningPos

	#region double PositionItem.m_fClosePrice
		public unsafe double m_fClosePrice
		{
			get {
				return this.m_pItem->m_fClosePrice;
			}

			set {
				this.m_pItem->m_fClosePrice = value;
			}
		}
	#endregion	// PositionItem.m_fClosePrice

	#region int PositionItem.m_nSharesSldLong
		/// <summary>
		/// The long and short splits of sold shares, tickets and dollars are independent fields.
		/// The wrapper does not check that they add up to the plain sold totals above.
		/// </summary>
		public unsafe int m_nSharesSldLong
		{
			get {
				return this.m_pItem->m_nSharesSldLong;
			}

			set {
				this.m_pItem->m_nSharesSldLong = value;
			}
		}
	#endregion	// PositionItem.m_nSharesSldLong

	#region int PositionItem.m_nSharesSldShort
		public unsafe int m_nSharesSldShort
		{
			get {
				return this.m_pItem->m_nSharesSldShort;
			}

			set {
				this.m_pItem->m_nSharesSldShort = value;
			}
		}
	#endregion	// PositionItem.m_nSharesSldShort

	#region int PositionItem.m_nTicketsSldLong
		public unsafe int m_nTicketsSldLong
		{
			get {
				return this.m_pItem->m_nTicketsSldLong;
			}

			set {
				this.m_pItem->m_nTicketsSldLong = value;
			}
		}
	#endregion	// PositionItem.m_nTicketsSldLong

	#region int PositionItem.m_nTicketsSldShort
		public unsafe int m_nTicketsSldShort
		{
			get {
				return this.m_pItem->m_nTicketsSldShort;
			}

			set {
				this.m_pItem->m_nTicketsSldShort = value;
			}
		}
	#endregion	// PositionItem.m_nTicketsSldShort

	#region double PositionItem.m_fDollarsSldLong
		public unsafe double m_fDollarsSldLong
		{
			get {
				return this.m_pItem->m_fDollarsSldLong;
			}

			set {
				this.m_pItem->m_fDollarsSldLong = value;
			}
		}
	#endregion	// PositionItem.m_fDollarsSldLong

	#region double PositionItem.m_fDollarsSldShort
		public unsafe double m_fDollarsSldShort
		{
			get {
				return this.m_pItem->m_fDollarsSldShort;
			}

			set {
				this.m_pItem->m_fDollarsSldShort = value;
			}
		}
	#endregion	// PositionItem.m_fDollarsSldShort

	#region int PositionItem.m_nLocate
		public unsafe int m_nLocate
		{
			get {
				return this.m_pItem->m_nLocate;
			}

			set {
				this.m_pItem->m_nLocate = value;
			}
		}
	#endregion	// PositionItem.m_nLocate

	#region string PositionItem.m_strLocateBroker
		/// <summary>
		/// Like the other text fields it has no setter, so the locate broker can only change on the
		/// native side.
		/// </summary>
		public unsafe string m_strLocateBroker
		{
			get {
				return new string(this.m_pItem->m_strLocateBroker);
			}
		}
	#endregion	// PositionItem.m_strLocateBroker

	#region double PositionItem.m_fMarkToMkt
		public unsafe double m_fMarkToMkt
		{
			get {
				return this.m_pItem->m_fMarkToMkt;
			}

			set {
				this.m_pItem->m_fMarkToMkt = value;
			}
		}
	#endregion	// PositionItem.m_fMarkToMkt

	#region double PositionItem.m_fMarginReq
		public unsafe double m_fMarginReq
		{
			get {
				return this.m_pItem->m_fMarginReq;
			}

			set {
				this.m_pItem->m_fMarginReq = value;
			}
		}
	#endregion	// PositionItem.m_fMarginReq

	#region double PositionItem.m_fMarginRelease
		public unsafe double m_fMarginRelease
		{
			get {
				return this.m_pItem->m_fMarginRelease;
			}

			set {
				this.m_pItem->m_fMarginRelease = value;
			}
		}
	#endregion	// PositionItem.m_fMarginRelease

	#region int PositionItem.m_nFlags
		/// <summary>
		/// Flags come through as a raw int; this class decodes no bit meanings.
		/// </summary>
		public unsafe int m_nFlags
		{
			get {
				return this.m_pItem->m_nFlags;
			}

			set {
				this.m_pItem->m_nFlags = value;
			}
		}
	#endregion	// PositionItem.m_nFlags

	#region bool PositionItem.isNull()



		/// <summary>
		/// Uses one-byte boolean marshaling. The result is true when no native record is attached,
		/// a state to rule out before using any other member.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool isNull()
		{
			return this.m_pItem == null;
		}
	#endregion	// PositionItem.isNull
	}
}
