/*
 * Binds a native ping message through m_pMsg and adds no fields of its own. Disposal calls FreeMsg
 * first, and a finally block makes sure BaseMsg's disposal always follows.
 */
namespace PelveDex
{
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	using PelveDex;

	public partial class PingMsg : PelveDex.BaseMsg
	{
		unsafe private CPingMsg* m_pMsg;

		private void DestroyMsg()
		{
			this.FreeMsg();
		}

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
