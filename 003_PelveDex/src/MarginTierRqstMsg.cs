/*
 * Wraps a native margin-tier request through a raw pointer, and its station field is read as a new
 * String on each access. The wrapper either borrows the block, when FLAG_NO_DELETE is set, or owns
 * it. Detach turns a borrowed block into an owned copy, and Release frees only an owned block
 * before clearing the pointer, so later calls do nothing.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;


using IntImath;
using IntStimath;

namespace PelveDex
{
	#region MarginTierRqstMsg
	public partial class MarginTierRqstMsg : BaseMsg
	{
		/// <summary>
		/// Raw pointer to the request struct. It becomes null after Release, and the property then
		/// dereferences null.
		/// </summary>
		unsafe private CMarginTierRqstMsg * m_pMsg;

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
		/// Chooses between the local free and ElledorMessage.free by FLAG_INIT_FOR_NATIVE, and only
		/// when the block is owned. Exceptions from free are swallowed.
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
		/// Copies the struct into memory from the allocator FLAG_NATIVE_MEMORY selects, lets go of
		/// the borrowed block without freeing it, and keeps ownership of the new block.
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
				pNew = (IntPtr)ElledorMessage.malloc(sizeof(CMarginTierRqstMsg));
			}
			else
			{
				pNew = (IntPtr)malloc(sizeof(CMarginTierRqstMsg));
			}

			memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)sizeof(CMarginTierRqstMsg)));

			// Lets go of the borrowed source without freeing it, because FLAG_NO_DELETE is still
			// set at this point.
			Release();

			m_pMsg = (CMarginTierRqstMsg *)(void *)pNew;
			m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
		}

		/// <summary>
		/// Release is reached only when isNull() is false, and a borrowed block is never freed
		/// here.
		/// </summary>
		~MarginTierRqstMsg()      
		{
            if (!isNull())
                Release();
		}

		/// <summary>
		/// The finally runs base.Dispose with the same b even if Release throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose(bool b)
		{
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
	#endregion MarginTierRqstMsg
}
