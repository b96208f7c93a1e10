/*
 * Wraps a native quote message through the protected pointer m_pMsg. Symbol and update time are
 * read-only text copies. Prices, sizes, cumulative volume and entitlement read and write their
 * native fields as stored. A group of bool properties reads and writes single members of the
 * native m_bitValidFields1 and m_bitValidFields2 structures, and one more reads m_bitFlags2 with
 * no setter. No setter touches any field but its own, so related values are kept in step by the
 * caller. Disposal frees the native message and then runs BaseMsg's disposal.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class QuoteMsg : PelveDex.BaseMsg
	{
	#region CQuoteMsg* QuoteMsg.m_pMsg
		/// <summary>
		/// Protected rather than private, as it is in the other message classes here, so a subclass
		/// can reach the native struct directly. No accessor checks it for null.
		/// </summary>
		protected unsafe CQuoteMsg* m_pMsg;
	#endregion	// QuoteMsg.m_pMsg

		/// <summary>
		/// Performs the same release as Dispose, without the BaseMsg step.
		/// </summary>
		private void DestroyMsg()
		{
			this.FreeMsg();
		}

		/// <summary>
		/// FreeMsg goes first in both branches. The finally block makes sure base.Dispose still
		/// receives the flag if freeing throws, and the attribute lets corrupted-state exceptions
		/// reach that block.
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

	#region string QuoteMsg.m_strSym
		/// <summary>
		/// Read-only text, copied into a new managed string on each get.
		/// </summary>
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pMsg->m_strSym);
			}
		}
	#endregion	// QuoteMsg.m_strSym

	#region sbyte QuoteMsg.m_chExch
		/// <summary>
		/// The exchange code is a single signed byte, stored as given.
		/// </summary>
		public unsafe sbyte m_chExch
		{
			get {
				return this.m_pMsg->m_chExch;
			}

			set {
				this.m_pMsg->m_chExch = value;
			}
		}
	#endregion	// QuoteMsg.m_chExch

	#region double QuoteMsg.m_fLastPrice
		/// <summary>
		/// Setting a price does not touch its validity bit. For example, writing m_fLastPrice
		/// leaves m_bitValidFields_m_bLastPrice as it was, so a caller that needs both changed sets
		/// each one.
		/// </summary>
		public unsafe double m_fLastPrice
		{
			get {
				return this.m_pMsg->m_fLastPrice;
			}

			set {
				this.m_pMsg->m_fLastPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fLastPrice

	#region double QuoteMsg.m_fBidPrice
		public unsafe double m_fBidPrice
		{
			get {
				return this.m_pMsg->m_fBidPrice;
			}

			set {
				this.m_pMsg->m_fBidPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fBidPrice

	#region double QuoteMsg.m_fAskPrice
		public unsafe double m_fAskPrice
		{
			get {
				return this.m_pMsg->m_fAskPrice;
			}

			set {
				this.m_pMsg->m_fAskPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fAskPrice

	#region double QuoteMsg.m_fHighPrice
		public unsafe double m_fHighPrice
		{
			get {
				return this.m_pMsg->m_fHighPrice;
			}

			set {
				this.m_pMsg->m_fHighPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fHighPrice

	#region double QuoteMsg.m_fLowPrice
		public unsafe double m_fLowPrice
		{
			get {
				return this.m_pMsg->m_fLowPrice;
			}

			set {
				this.m_pMsg->m_fLowPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fLowPrice

	#region double QuoteMsg.m_fOpenPrice
		public unsafe double m_fOpenPrice
		{
			get {
				return this.m_pMsg->m_fOpenPrice;
			}

			set {
				this.m_pMsg->m_fOpenPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_fOpenPrice

	#region int QuoteMsg.m_nCumVolume
		/// <summary>
		/// Volume and size values are plain ints with no overflow or sign checks in this wrapper.
		/// </summary>
		public unsafe int m_nCumVolume
		{
			get {
				return this.m_pMsg->m_nCumVolume;
			}

			set {
				this.m_pMsg->m_nCumVolume = value;
			}
		}
	#endregion	// QuoteMsg.m_nCumVolume

	#region int QuoteMsg.m_nLastSize
		public unsafe int m_nLastSize
		{
			get {
				return this.m_pMsg->m_nLastSize;
			}

			set {
				this.m_pMsg->m_nLastSize = value;
			}
		}
	#endregion	// QuoteMsg.m_nLastSize

	#region int QuoteMsg.m_nPrePostLastSize
		public unsafe int m_nPrePostLastSize
		{
			get {
				return this.m_pMsg->m_nPrePostLastSize;
			}

			set {
				this.m_pMsg->m_nPrePostLastSize = value;
			}
		}
	#endregion	// QuoteMsg.m_nPrePostLastSize

	#region string QuoteMsg.m_strUpdateTime
		/// <summary>
		/// The update time exists only as native text. It is copied on each read and never parsed
		/// here.
		/// </summary>
		public unsafe string m_strUpdateTime
		{
			get {
				return new string(this.m_pMsg->m_strUpdateTime);
			}
		}
	#endregion	// QuoteMsg.m_strUpdateTime

	#region int QuoteMsg.m_nEntitlement
		/// <summary>
		/// Entitlement is a raw int that this class does not interpret.
		/// </summary>
		public unsafe int m_nEntitlement
		{
			get {
				return this.m_pMsg->m_nEntitlement;
			}

			set {
				this.m_pMsg->m_nEntitlement = value;
			}
		}
	#endregion	// QuoteMsg.m_nEntitlement

	#region int QuoteMsg.m_nBidSize
		public unsafe int m_nBidSize
		{
			get {
				return this.m_pMsg->m_nBidSize;
			}

			set {
				this.m_pMsg->m_nBidSize = value;
			}
		}
	#endregion	// QuoteMsg.m_nBidSize

	#region int QuoteMsg.m_nAskSize
		public unsafe int m_nAskSize
		{
			get {
				return this.m_pMsg->m_nAskSize;
			}

			set {
				this.m_pMsg->m_nAskSize = value;
			}
		}
	#endregion	// QuoteMsg.m_nAskSize

	#region bool QuoteMsg.m_bitValidFields_m_bLastPrice
		/// <summary>
		/// Each validity property reads and writes one named member of m_bitValidFields1 and is
		/// marshaled as a one-byte boolean. The native layout decides how those members share
		/// storage.
		/// </summary>
		public unsafe bool m_bitValidFields_m_bLastPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bLastPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bLastPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bLastPrice

	#region bool QuoteMsg.m_bitValidFields_m_bBidPrice
		public unsafe bool m_bitValidFields_m_bBidPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bBidPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bBidPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bBidPrice

	#region bool QuoteMsg.m_bitValidFields_m_bAskPrice
		public unsafe bool m_bitValidFields_m_bAskPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bAskPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bAskPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bAskPrice

	#region bool QuoteMsg.m_bitValidFields_m_bOpenPrice
		public unsafe bool m_bitValidFields_m_bOpenPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bOpenPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bOpenPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bOpenPrice

	#region bool QuoteMsg.m_bitValidFields_m_bHighPrice
		public unsafe bool m_bitValidFields_m_bHighPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bHighPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bHighPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bHighPrice

	#region bool QuoteMsg.m_bitValidFields_m_bLowPrice
		public unsafe bool m_bitValidFields_m_bLowPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bLowPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bLowPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bLowPrice

	#region bool QuoteMsg.m_bitValidFields_m_bPrePostLastPrice
		public unsafe bool m_bitValidFields_m_bPrePostLastPrice
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bPrePostLastPrice;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bPrePostLastPrice = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bPrePostLastPrice

	#region bool QuoteMsg.m_bitValidFields_m_bCumValue
		public unsafe bool m_bitValidFields_m_bCumValue
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields1.m_bCumValue;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields1.m_bCumValue = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bCumValue

	#region bool QuoteMsg.m_bitValidFields_m_bUp
		/// <summary>
		/// These three bits live in m_bitValidFields2, although the property names carry no number.
		/// Nothing here stops up, unchanged and down from being true at the same time.
		/// </summary>
		public unsafe bool m_bitValidFields_m_bUp
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields2.m_bUp;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields2.m_bUp = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bUp

	#region bool QuoteMsg.m_bitValidFields_m_bUnchanged
		public unsafe bool m_bitValidFields_m_bUnchanged
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields2.m_bUnchanged;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields2.m_bUnchanged = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bUnchanged

	#region bool QuoteMsg.m_bitValidFields_m_bDown
		public unsafe bool m_bitValidFields_m_bDown
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitValidFields2.m_bDown;
			}

			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.m_pMsg->m_bitValidFields2.m_bDown = value;
			}
		}
	#endregion	// QuoteMsg.m_bitValidFields_m_bDown

	#region bool QuoteMsg.m_bitFlags_m_bBovespaAuction
		/// <summary>
		/// Read-only: the flag comes from m_bitFlags2 and can only change on the native side.
		/// </summary>
		public unsafe bool m_bitFlags_m_bBovespaAuction
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.m_pMsg->m_bitFlags2.m_bBovespaAuction;
			}
		}
	#endregion	// QuoteMsg.m_bitFlags_m_bBovespaAuction
	}
}
