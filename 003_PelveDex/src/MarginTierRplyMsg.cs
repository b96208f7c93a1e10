/*
 * Wraps a native margin-tier reply through a raw pointer, and reads its station field as a new
 * String each time. Next to the native block it carries m_listMarginTier, a managed list that no
 * method here reads or writes. Release, Detach, the finalizer and Dispose manage the block as in
 * the other wrappers, with FLAG_NO_DELETE marking memory that is borrowed rather than owned.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Collections.Generic;


using IntImath;
using IntStimath;

namespace PelveDex
{
	#region MarginTierRplyMsg
	public partial class MarginTierRplyMsg : BaseMsg
	{
		unsafe private CMarginTierRplyMsg * m_pMsg;
		#region internal variables
		/// <summary>
		/// Lives in managed memory, apart from the native block. Detach does not copy it, Release
		/// does not clear it, and it stays null until something assigns it.
		/// </summary>
		public List<MarginTierItem> m_listMarginTier;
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
		/// An owned block is freed through the allocator that FLAG_INIT_FOR_NATIVE names, and a
		/// borrowed one is only dropped. Errors from free are discarded, and the pointer is cleared
		/// either way.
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
		/// Takes a private copy of the whole native struct, lets go of the borrowed block without
		/// freeing it, and clears FLAG_NO_DELETE so this wrapper frees the copy later.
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
				pNew = (IntPtr)ElledorMessage.malloc(sizeof(CMarginTierRplyMsg));
			}
			else
			{
				pNew = (IntPtr)malloc(sizeof(CMarginTierRplyMsg));
			}

			memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)sizeof(CMarginTierRplyMsg)));

			// Order matters here: the copy must exist before Release clears m_pMsg, and
			// FLAG_NO_DELETE must still be set so nothing is freed.
			Release();

			m_pMsg = (CMarginTierRplyMsg *)(void *)pNew;
			m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
		}

		~MarginTierRplyMsg()      
		{
            if (!isNull())
                Release();
		}

		/// <summary>
		/// Both branches release the native block first, then call the base with b from a finally.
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
		#region virtual methods
		#endregion virtual methods
	}
	#endregion MarginTierRplyMsg
}
