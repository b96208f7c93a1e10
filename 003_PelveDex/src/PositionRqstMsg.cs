/*
 * Wraps a native position request through m_pMsg. Station, account and symbol are read-only text
 * copies, while record id and record count are plain read-write ints in the native struct.
 * Disposal frees the native message and then runs BaseMsg's disposal in a finally block.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class PositionRqstMsg : PelveDex.BaseMsg
	{
		unsafe private CPositionRqstMsg* m_pMsg;

		private void DestroyMsg()
		{
			this.FreeMsg();
		}

		/// <summary>
		/// The two branches differ only in the flag handed to base.Dispose; FreeMsg always runs
		/// first.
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

	#region string PositionRqstMsg.m_strStation
		public unsafe string m_strStation
		{
			get {
				return new string(this.m_pMsg->m_strStation);
			}
		}
	#endregion	// PositionRqstMsg.m_strStation

	#region string PositionRqstMsg.m_strAcct
		public unsafe string m_strAcct
		{
			get {
				return new string(this.m_pMsg->m_strAcct);
			}
		}
	#endregion	// PositionRqstMsg.m_strAcct

	#region string PositionRqstMsg.m_strSym
		public unsafe string m_strSym
		{
			get {
				return new string(this.m_pMsg->m_strSym);
			}
		}
	#endregion	// PositionRqstMsg.m_strSym

	#region int PositionRqstMsg.m_nRecordId
		/// <summary>
		/// Id and count are stored as given. No check relates them, so a zero or negative count
		/// reaches the native request unchanged.
		/// </summary>
		public unsafe int m_nRecordId
		{
			get {
				return this.m_pMsg->m_nRecordId;
			}

			set {
				this.m_pMsg->m_nRecordId = value;
			}
		}
	#endregion	// PositionRqstMsg.m_nRecordId

	#region int PositionRqstMsg.m_nRecordCnt
		public unsafe int m_nRecordCnt
		{
			get {
				return this.m_pMsg->m_nRecordCnt;
			}

			set {
				this.m_pMsg->m_nRecordCnt = value;
			}
		}
	#endregion	// PositionRqstMsg.m_nRecordCnt
	}
}
