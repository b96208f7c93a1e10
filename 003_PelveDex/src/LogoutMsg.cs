/*
 * Wraps a native logout message through a raw pointer, and exposes its one field, m_strStation, as
 * a new String on each read. Ownership follows m_usFlag as in the other message wrappers:
 * FLAG_NO_DELETE marks a borrowed block, which Detach replaces with an owned copy. Release,
 * reached from the finalizer and from Dispose, frees only an owned block before clearing the
 * pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;


using IntImath;
using IntStimath;

namespace PelveDex
{
	#region LogoutMsg
	public partial class LogoutMsg : BaseMsg
	{
		/// <summary>
		/// Raw pointer to the logout struct. Whether it is ever freed depends on FLAG_NO_DELETE in
		/// m_usFlag, not on this field.
		/// </summary>
		unsafe private CLogoutMsg * m_pMsg;

		#region internal variables

		#endregion internal variables
		#region wrapper methods

		#endregion wrapper methods
		#region wrapper properties
		unsafe public String m_strStation
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strStation[0]));
			}
		}
		#endregion wrapper properties
		#region virtual methods

		private void DestroyMsg()
		{
			Release();
		}

		/// <summary>
		/// Frees only an owned block, with the allocator that FLAG_INIT_FOR_NATIVE picks, and
		/// ignores exceptions from free. Clearing the pointer afterward makes repeat calls
		/// harmless.
		/// </summary>
		unsafe private void Release()
		{
			if(m_pMsg != null)
			{
				if((m_usFlag&ElledorMessage.FLAG_NO_DELETE) == 0)
				{
					try
					{
						if((m_usFlag&ElledorMessage.FLAG_INIT_FOR_NATIVE) == 0)
						{
							free(m_pMsg);
						}
						else
						{
							ElledorMessage.free(m_pMsg);
						}
					}
                    catch (Exception)
					{
					}
				}
				m_pMsg = null;
			}
		}

		/// <summary>
		/// Copies a message this wrapper borrows into a fresh block from the allocator
		/// FLAG_NATIVE_MEMORY selects. Release lets go of the old block without freeing it, and
		/// the wrapper keeps the new one.
		/// </summary>
		unsafe public override void Detach()
		{
			IntPtr pNew;

            if ((m_usFlag & ElledorMessage.FLAG_NO_DELETE) == 0)
            {
                return;
            }

			if((m_usFlag & ElledorMessage.FLAG_NATIVE_MEMORY) != 0)
			{
				pNew = (IntPtr)ElledorMessage.malloc(sizeof(CLogoutMsg));
			}
			else
			{
				pNew = (IntPtr)malloc(sizeof(CLogoutMsg));
			}

			memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)sizeof(CLogoutMsg)));

			// Runs after the copy because it clears m_pMsg, and before the flag change so the
			// source is not freed.
			Release();

			m_pMsg = (CLogoutMsg *)(void *)pNew;
			m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
		}

		~LogoutMsg()      
		{
            if (!isNull())
                Release();
		}

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool b)
		{
            // Same steps either way. The finally makes sure the base sees b even if Release
            // throws.
            if (b)
            {
                try
                {
                    Release();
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
                    Release();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
		}
		#endregion virtual methods
		#region non-wrapper methods
		#endregion non-wrapper methods
	}
	#endregion LogoutMsg
}
