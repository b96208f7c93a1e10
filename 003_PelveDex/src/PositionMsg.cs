/*
 * Wraps one native position message through the private pointer m_pMsg. It mirrors the position
 * fields that PositionItem exposes, except the instrument byte. Account, symbol and locate broker
 * text are read-only copies, and every numeric property reads or writes its native field directly,
 * with no checks or conversions. Disposal hands the native message to FreeMsg and then always runs
 * BaseMsg's disposal.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class PositionMsg : PelveDex.BaseMsg
	{
		/// <summary>
		/// No accessor below checks this pointer for null. It is the only link to the native
		/// message and must stay valid for as long as any property is used.
		/// </summary>
		unsafe private CPositionMsg* m_pMsg;

		/// <summary>
		/// Performs the same release step as Dispose, without the BaseMsg cleanup that follows it
		/// there.
		/// </summary>
		private void DestroyMsg()
		{
			this.FreeMsg();
		}

		/// <summary>
		/// The attribute lets this method see corrupted-state exceptions, such as access violations
		/// from native code, so the finally block still runs. In both branches FreeMsg goes first
		/// and base.Dispose receives the same flag.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			if (b)
			{
				try
				{
					this.FreeMsg();
				}
				finally
				{
					base.Dispose(true);
				}
			}
			else
			{
				try
				{
					this.FreeMsg();
				}
				finally
				{
					base.Dispose(false);
				}
			}
		}

	#region string PositionMsg.m_strAcct
		/// <summary>
		/// Each read allocates a new managed string from the native text up to its terminator;
		/// there is no setter.
		/// </summary>
		public unsafe string m_strAcct
		{
			get {
				return new string(this.m_pMsg->m_strAcct);
			}
		}
	#endregion	// PositionMsg.m_strAcct

	#region string PositionMsg.m_strSym
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pMsg->m_strSym);
			}
		}
	#endregion	// PositionMsg.m_strSym

	#region int PositionMsg.m_nSharesBot
		/// <summary>
		/// Share and ticket counts map one-to-one to native ints. Writes go straight into the
		/// message without a range check, so negative values are stored as given.
		/// </summary>
		public unsafe int m_nSharesBot
		{
			get {
				return this.m_pMsg->m_nSharesBot;
			}

			set {
				this.m_pMsg->m_nSharesBot = value;
			}
		}
	#endregion	// PositionMsg.m_nSharesBot

	#region int PositionMsg.m_nSharesSld
		public unsafe int m_nSharesSld
		{
			get {
				return this.m_pMsg->m_nSharesSld;
			}

			set {
				this.m_pMsg->m_nSharesSld = value;
			}
		}
	#endregion	// PositionMsg.m_nSharesSld

	#region int PositionMsg.m_nTicketsBot
		public unsafe int m_nTicketsBot
		{
			get {
				return this.m_pMsg->m_nTicketsBot;
			}

			set {
				this.m_pMsg->m_nTicketsBot = value;
			}
		}
	#endregion	// PositionMsg.m_nTicketsBot

	#region int PositionMsg.m_nTicketsSld
		public unsafe int m_nTicketsSld
		{
			get {
				return this.m_pMsg->m_nTicketsSld;
			}

			set {
				this.m_pMsg->m_nTicketsSld = value;
			}
		}
	#endregion	// PositionMsg.m_nTicketsSld

	#region double PositionMsg.m_fDollarsBot
		/// <summary>
		/// Dollar and cost amounts are doubles passed through unchanged; this wrapper does no
		/// rounding.
		/// </summary>
		public unsafe double m_fDollarsBot
		{
			get {
				return this.m_pMsg->m_fDollarsBot;
			}

			set {
				this.m_pMsg->m_fDollarsBot = value;
			}
		}
	#endregion	// PositionMsg.m_fDollarsBot

	#region double PositionMsg.m_fDollarsSld
		public unsafe double m_fDollarsSld
		{
			get {
				return this.m_pMsg->m_fDollarsSld;
			}

			set {
				this.m_pMsg->m_fDollarsSld = value;
			}
		}
	#endregion	// PositionMsg.m_fDollarsSld

	#region double PositionMsg.m_fReal
		public unsafe double m_fReal
		{
			get {
				return this.m_pMsg->m_fReal;
			}

			set {
				this.m_pMsg->m_fReal = value;
			}
		}
	#endregion	// PositionMsg.m_fReal

	#region double PositionMsg.m_fPositionCost
		public unsafe double m_fPositionCost
		{
			get {
				return this.m_pMsg->m_fPositionCost;
			}

			set {
				this.m_pMsg->m_fPositionCost = value;
			}
		}
	#endregion	// PositionMsg.m_fPositionCost

	#region double PositionMsg.m_fDayPositionCost
		public unsafe double m_fDayPositionCost
		{
			get {
				return this.m_pMsg->m_fDayPositionCost;
			}

			set {
				this.m_pMsg->m_fDayPositionCost = value;
			}
		}
	#endregion	// PositionMsg.m_fDayPositionCost

	#region int PositionMsg.m_nRecordId
		public unsafe int m_nRecordId
		{
			get {
				return this.m_pMsg->m_nRecordId;
			}

			set {
				this.m_pMsg->m_nRecordId = value;
			}
		}
	#endregion	// PositionMsg.m_nRecordId

	#region int PositionMsg.m_nOpeningPosition
		public unsafe int m_nOpeningPosition
		{
			get {
				return this.m_pMsg->m_nOpeningPosition;
			}

			set {
				this.m_pMsg->m_nOpeningPosition = value;
			}
		}
	#endregion	// PositionMsg.m_nOpeningPosition

	#region int PositionMsg.m_nDayOpeningPos
		public unsafe int m_nDayOpeningPos
		{
			get {
				return this.m_pMsg->m_nDayOpeningPos;
			}

			set {
				this.m_pMsg->m_nDayOpeningPos = value;
			}
		}
	#endregion	// PositionMsg.m_nDayOpeningPos

	#region double PositionMsg.m_fClosePrice
		public unsafe double m_fClosePrice
		{
			get {
				return this.m_pMsg->m_fClosePrice;
			}

			set {
				this.m_pMsg->m_fClosePrice = value;
			}
		}
	#endregion	// PositionMsg.m_fClosePrice

	#region int PositionMsg.m_nSharesSldLong
		/// <summary>
		/// The long and short splits of the sold figures are separate native fields. Nothing here
		/// keeps them consistent with the sold totals.
		/// </summary>
		public unsafe int m_nSharesSldLong
		{
			get {
				return this.m_pMsg->m_nSharesSldLong;
			}

			set {
				this.m_pMsg->m_nSharesSldLong = value;
			}
		}
	#endregion	// PositionMsg.m_nSharesSldLong

	#region int PositionMsg.m_nSharesSldShort
		public unsafe int m_nSharesSldShort
		{
			get {
				return this.m_pMsg->m_nSharesSldShort;
			}

			set {
				this.m_pMsg->m_nSharesSldShort = value;
			}
		}
	#endregion	// PositionMsg.m_nSharesSldShort

	#region int PositionMsg.m_nTicketsSldLong
		public unsafe int m_nTicketsSldLong
		{
			get {
				return this.m_pMsg->m_nTicketsSldLong;
			}

			set {
				this.m_pMsg->m_nTicketsSldLong = value;
			}
		}
	#endregion	// PositionMsg.m_nTicketsSldLong

	#region int PositionMsg.m_nTicketsSldShort
		public unsafe int m_nTicketsSldShort
		{
			get {
				return this.m_pMsg->m_nTicketsSldShort;
			}

			set {
				this.m_pMsg->m_nTicketsSldShort = value;
			}
		}
	#endregion	// PositionMsg.m_nTicketsSldShort

	#region double PositionMsg.m_fDollarsSldLong
		public unsafe double m_fDollarsSldLong
		{
			get {
				return this.m_pMsg->m_fDollarsSldLong;
			}

			set {
				this.m_pMsg->m_fDollarsSldLong = value;
			}
		}
	#endregion	// PositionMsg.m_fDollarsSldLong

	#region double PositionMsg.m_fDollarsSldShort
		public unsafe double m_fDollarsSldShort
		{
			get {
				return this.m_pMsg->m_fDollarsSldShort;
			}

			set {
				this.m_pMsg->m_fDollarsSldShort = value;
			}
		}
	#endregion	// PositionMsg.m_fDollarsSldShort

	#region int PositionMsg.m_nLocate
		public unsafe int m_nLocate
		{
			get {
				return this.m_pMsg->m_nLocate;
			}

			set {
				this.m_pMsg->m_nLocate = value;
			}
		}
	#endregion	// PositionMsg.m_nLocate

	#region string PositionMsg.m_strLocateBroker
		/// <summary>
		/// Read-only text that is copied fresh on every get.
		/// </summary>
		public unsafe string m_strLocateBroker
		{
			get {
				return new string(this.m_pMsg->m_strLocateBroker);
			}
		}
	#endregion	// PositionMsg.m_strLocateBroker

	#region double PositionMsg.m_fMarkToMkt
		public unsafe double m_fMarkToMkt
		{
			get {
				return this.m_pMsg->m_fMarkToMkt;
			}

			set {
				this.m_pMsg->m_fMarkToMkt = value;
			}
		}
	#endregion	// PositionMsg.m_fMarkToMkt

	#region double PositionMsg.m_fMarginReq
		public unsafe double m_fMarginReq
		{
			get {
				return this.m_pMsg->m_fMarginReq;
			}

			set {
				this.m_pMsg->m_fMarginReq = value;
			}
		}
	#endregion	// PositionMsg.m_fMarginReq

	#region double PositionMsg.m_fMarginRelease
		public unsafe double m_fMarginRelease
		{
			get {
				return this.m_pMsg->m_fMarginRelease;
			}

			set {
				this.m_pMsg->m_fMarginRelease = value;
			}
		}
	#endregion	// PositionMsg.m_fMarginRelease

	#region int PositionMsg.m_nFlags
		/// <summary>
		/// Raw flag bits as an int; no bit meanings are decoded here.
		/// </summary>
		public unsafe int m_nFlags
		{
			get {
				return this.m_pMsg->m_nFlags;
			}

			set {
				this.m_pMsg->m_nFlags = value;
			}
		}
	#endregion	// PositionMsg.m_nFlags
	}
}
