/*
 * Wraps a native quote reply through m_pMsg and exposes its item count, first quote item and
 * company name text. GetFirstQuoteItem returns a new QuoteItem bound to the native first-item
 * pointer; check it with IsNull before use. Disposal frees the native message before BaseMsg's
 * disposal.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class QuoteRplyMsg : PelveDex.BaseMsg
	{
		unsafe private CQuoteRplyMsg* m_pMsg;

		private void DestroyMsg()
		{
			this.FreeMsg();
		}

	#region int QuoteRplyMsg::GetQuoteItemCount()
		/// <summary>
		/// Asks the native message for the count instead of reading a stored field, as
		/// PositionRplyMsg does.
		/// </summary>
		public unsafe int GetQuoteItemCount()
		{
			return this.m_pMsg->GetQuoteItemCount();
		}
	#endregion	// QuoteRplyMsg::GetQuoteItemCount

	#region QuoteItem QuoteRplyMsg::GetFirstQuoteItem()
		public unsafe QuoteItem GetFirstQuoteItem()
		{
			QuoteItem tempQuoteItem = new QuoteItem();
			tempQuoteItem.m_pQI = this.m_pMsg->GetFirstQuoteItem();
			return tempQuoteItem;
		}
	#endregion	// QuoteRplyMsg::GetFirstQuoteItem

	#region string QuoteRplyMsg.m_strCompanyName
		public unsafe string m_strCompanyName
		{
			get {
				return new string(this.m_pMsg->m_strCompanyName);
			}
		}
	#endregion	// QuoteRplyMsg.m_strCompanyName

		/// <summary>
		/// QuoteItem wrappers handed out earlier hold no link back to this message, so they keep
		/// their raw pointers after this runs.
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
	}
}
