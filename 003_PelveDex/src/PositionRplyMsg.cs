/*
 * Wraps a native position reply that holds request fields, a file name and a list of position
 * items. Iteration starts with GetFirstPositionItem and continues with GetNextPositionItem. Each
 * call returns a new PositionItem bound to whatever pointer the native side hands back. Neither
 * call takes an index, so the current position is held by the native message. Check each returned
 * wrapper with isNull before reading from it.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class PositionRplyMsg : PelveDex.BaseMsg
	{
		unsafe private CPositionRplyMsg* m_pMsg;

		private void DestroyMsg()
		{
			this.FreeMsg();
		}

	#region int PositionRplyMsg::GetPositionItemCount()
		/// <summary>
		/// Reads the stored count field directly rather than walking the items, so it reports
		/// whatever the native message recorded.
		/// </summary>
		public unsafe int GetPositionItemCount()
		{
			return this.m_pMsg->m_nPositionItemCount;
		}
	#endregion	// PositionRplyMsg::GetPositionItemCount

	#region PositionItem PositionRplyMsg::GetFirstPositionItem()
		/// <summary>
		/// The returned wrapper itself is never null. Only its isNull tells whether the native side
		/// supplied an item.
		/// </summary>
		public unsafe PositionItem GetFirstPositionItem()
		{
			PositionItem tempPositionItem = new PositionItem();
			tempPositionItem.m_pItem = this.m_pMsg->GetFirstPositionItem();
			return tempPositionItem;
		}
	#endregion	// PositionRplyMsg::GetFirstPositionItem

	#region PositionItem PositionRplyMsg::GetNextPositionItem()
		/// <summary>
		/// Advances the native side's cursor. Called before GetFirstPositionItem, it depends on
		/// whatever position the native message starts at.
		/// </summary>
		public unsafe PositionItem GetNextPositionItem()
		{
			PositionItem tempPositionItem = new PositionItem();
			tempPositionItem.m_pItem = this.m_pMsg->GetNextPositionItem();
			return tempPositionItem;
		}
	#endregion	// PositionRplyMsg::GetNextPositionItem

	#region string PositionRplyMsg.m_strStation
		public unsafe string m_strStation
		{
			get {
				return new string(this.m_pMsg->m_strStation);
			}
		}
	#endregion	// PositionRplyMsg.m_strStation

	#region string PositionRplyMsg.m_strAcct
		public unsafe string m_strAcct
		{
			get {
				return new string(this.m_pMsg->m_strAcct);
			}
		}
	#endregion	// PositionRplyMsg.m_strAcct

	#region string PositionRplyMsg.m_strSym
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pMsg->m_strSym);
			}
		}
	#endregion	// PositionRplyMsg.m_strSym

	#region sbyte PositionRplyMsg.m_chRqstType
		public unsafe sbyte m_chRqstType
		{
			get {
				return this.m_pMsg->m_chRqstType;
			}

			set {
				this.m_pMsg->m_chRqstType = value;
			}
		}
	#endregion	// PositionRplyMsg.m_chRqstType

	#region int PositionRplyMsg.m_nRqstRecordId
		public unsafe int m_nRqstRecordId
		{
			get {
				return this.m_pMsg->m_nRqstRecordId;
			}

			set {
				this.m_pMsg->m_nRqstRecordId = value;
			}
		}
	#endregion	// PositionRplyMsg.m_nRqstRecordId

	#region int PositionRplyMsg.m_nRqstRecordCnt
		public unsafe int m_nRqstRecordCnt
		{
			get {
				return this.m_pMsg->m_nRqstRecordCnt;
			}

			set {
				this.m_pMsg->m_nRqstRecordCnt = value;
			}
		}
	#endregion	// PositionRplyMsg.m_nRqstRecordCnt

	#region string PositionRplyMsg.m_strFileName
		/// <summary>
		/// The file name is read-only here and is copied into a new managed string on every get.
		/// </summary>
		public unsafe string m_strFileName
		{
			get {
				return new string(this.m_pMsg->m_strFileName);
			}
		}
	#endregion	// PositionRplyMsg.m_strFileName

		/// <summary>
		/// FreeMsg runs before BaseMsg's disposal, and the finally block makes the base step run
		/// even if freeing throws. PositionItem wrappers obtained earlier hold no reference to this
		/// message, so they keep their raw pointers after this runs.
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
