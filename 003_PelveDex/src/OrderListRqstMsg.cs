/*
 * Wraps a native order-list request that is reached through m_pMsg. The station text is a
 * read-only copy, while the request type, record id and record count are read-write values kept in
 * the native struct. Every accessor dereferences the pointer directly, so the object must be bound
 * to a live native message. Dispose passes the message to FreeMsg before BaseMsg's own disposal.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class OrderListRqstMsg : PelveDex.BaseMsg
	{
		unsafe private COrderListRqstMsg* m_pMsg;

		private void DestroyMsg()
		{
			this.FreeMsg();
		}

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			// Both branches call FreeMsg first, then call base disposal in a finally block, so
			// BaseMsg's cleanup still runs if freeing throws. The flag reaches base.Dispose
			// unchanged.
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

	#region string OrderListRqstMsg.m_strStation
		public unsafe string m_strStation
		{
			get {
				// Each get builds a new managed string from the native text, read up to its
				// terminator. There is no setter.
				return new string(this.m_pMsg->m_strStation);
			}
		}
	#endregion	// OrderListRqstMsg.m_strStation

	#region sbyte OrderListRqstMsg.m_chRqstType
		public unsafe sbyte m_chRqstType
		{
			get {
				return this.m_pMsg->m_chRqstType;
			}

			set {
				this.m_pMsg->m_chRqstType = value;
			}
		}
	#endregion	// OrderListRqstMsg.m_chRqstType

	#region int OrderListRqstMsg.m_nRecordId
		public unsafe int m_nRecordId
		{
			get {
				return this.m_pMsg->m_nRecordId;
			}

			set {
				this.m_pMsg->m_nRecordId = value;
			}
		}
	#endregion	// OrderListRqstMsg.m_nRecordId

	#region int OrderListRqstMsg.m_nRecordCnt
		public unsafe int m_nRecordCnt
		{
			get {
				return this.m_pMsg->m_nRecordCnt;
			}

			set {
				this.m_pMsg->m_nRecordCnt = value;
			}
		}
	#endregion	// OrderListRqstMsg.m_nRecordCnt
	}
}
