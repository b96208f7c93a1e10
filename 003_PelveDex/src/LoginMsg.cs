/*
 * Wraps a native login message reached through a raw pointer, and reads and writes its fields in
 * place through properties. String fields can only be read. The settable fields are
 * m_nProcessType, m_nLocalPort, m_bReplaceLogin and the ChangePassword bit pair. m_usFlag records
 * whether the wrapper owns the block. Detach turns a borrowed block into an owned copy, and
 * Release, reached from the finalizer and from Dispose, frees an owned block and then clears the
 * pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;


using IntImath;
using IntStimath;

namespace PelveDex
{
	#region LoginMsg
	public partial class LoginMsg : BaseMsg
	{
		/// <summary>
		/// Raw pointer to the login struct. While FLAG_NO_DELETE is set in m_usFlag the block is
		/// borrowed, and every property still reads and writes that borrowed memory directly.
		/// </summary>
		unsafe private CLoginMsg * m_pMsg;

		#region internal variables

		#endregion internal variables
		#region wrapper methods

		#endregion wrapper methods
		#region wrapper properties
		unsafe public String m_strPid
		{
			get
			{
				// Each read copies the native buffer into a new String, so the result is a
				// snapshot. None of the string fields here has a setter, so they change only on
				// the native side.
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strPid[0]));
			}
		}
		unsafe public String m_strPassword
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strPassword[0]));
			}
		}
		unsafe public int m_nProcessType
		{
			get
			{
				return m_pMsg->m_nProcessType;
			}
			set
			{
				m_pMsg->m_nProcessType = value;
			}
		}
		unsafe public String m_strLocalHostName
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strLocalHostName[0]));
			}
		}
		unsafe public String m_strLocalIp
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strLocalIp[0]));
			}
		}
		unsafe public int m_nLocalPort
		{
			get
			{
				return m_pMsg->m_nLocalPort;
			}
			set
			{
				m_pMsg->m_nLocalPort = value;
			}
		}

		/// <summary>
		/// Stored as one byte: any nonzero byte reads as true, and the setter writes exactly 1 or
		/// 0. So a stored 2 reads as true and becomes 1 once it is written back.
		/// </summary>
		unsafe public bool m_bReplaceLogin
		{
			get
			{
				return m_pMsg->m_bReplaceLogin != 0;
			}
			set
			{
				m_pMsg->m_bReplaceLogin = (byte)(value ? 1U : 0);
			}
		}
		unsafe public sbyte m_chStationType
		{
			get
			{
				return m_pMsg->m_chStationType;
			}
		}

		unsafe public bool m_bAllowAcctMaint
		{
			get
			{
				return m_pMsg->m_bAllowAcctMaint!=0;
			}
		}
		unsafe public String m_strServerTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strServerTime[0]));
			}
		}

		unsafe public String m_strPriorTradingDate
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strPriorTradingDate[0]));
			}
		}
		unsafe public String m_strLicenseWarning
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strLicenseWarning[0]));
			}
		}
		unsafe public String m_strMarketOpenTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strMarketOpenTime[0]));
			}
		}
		unsafe public String m_strMarketCloseTime
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strMarketCloseTime[0]));
			}
		}
		unsafe public int m_nFlags
		{
			get
			{
				return m_pMsg->m_nFlags;
			}
		}
		/// <summary>
		/// True only when both mask 4 and mask 64 are set in m_nFlags2. With m_nFlags2 = 68 the
		/// getter returns true, but with 4 alone it returns false. Setting false on 69 clears both
		/// masks and leaves 1, so the other bits survive either way.
		/// </summary>
		unsafe public bool ChangePassword
		{
			get
			{
				return ((m_pMsg->m_nFlags2 & 4) != 0) && ((m_pMsg->m_nFlags2 & 64)!=0);
			}
			set
			{
				if(value)
				{
					m_pMsg->m_nFlags2 |= 4;
					m_pMsg->m_nFlags2 |= 64;
				}
				else
				{
					m_pMsg->m_nFlags2 &= ~4;
					m_pMsg->m_nFlags2 &= ~64;
				}
			}
		}

		unsafe public String m_strText
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strText[0]));
			}
		}

		unsafe public String m_strSettlementDate
		{
			get
			{
				return new String(NativeMsg.GetStringBuffer(&m_pMsg->m_strSettlementDate[0]));
			}
		}

		unsafe public int m_nFeatures
		{
			get
			{
				return m_pMsg->m_nFeatures;
			}
		}

		unsafe public int m_nFeatures2
		{
			get
			{
				return m_pMsg->m_nFeatures2;
			}
		}

		unsafe public int m_nFeatures3
		{
			get
			{
				return m_pMsg->m_nFeatures3;
			}
		}

		unsafe public int m_nFeatures4
		{
			get
			{
				return m_pMsg->m_nFeatures4;
			}
		}
		#endregion wrapper properties
		#region virtual methods

		private void DestroyMsg()
		{
			Release();
		}

		/// <summary>
		/// Frees only an owned block, using the allocator that FLAG_INIT_FOR_NATIVE selects, and
		/// swallows any exception from free. The pointer is cleared in both the owned and the
		/// borrowed case, so a second call does nothing.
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
		/// Replaces a borrowed message with a private copy that this wrapper owns. A message that
		/// this wrapper already owns is returned untouched. The copy comes from the native
		/// allocator when FLAG_NATIVE_MEMORY is set and from the local heap otherwise.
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
				pNew = (IntPtr)ElledorMessage.malloc(sizeof(CLoginMsg));
			}
			else
			{
				pNew = (IntPtr)malloc(sizeof(CLoginMsg));
			}

			// The source block is borrowed, so Release frees nothing; it only lets go of it.
			memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)sizeof(CLoginMsg)));

			// Must come after the copy, because it clears m_pMsg, and while FLAG_NO_DELETE is
			// still set.
			Release();

			m_pMsg = (CLoginMsg *)(void *)pNew;
			// Clearing the flag makes this wrapper the owner, so from now on Release frees the
			// copy.
			m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
		}

		/// <summary>
		/// Release is reached only when isNull() is false, and it frees nothing while the block is
		/// borrowed.
		/// </summary>
		~LoginMsg()      
		{
            if (!isNull())
                Release();
		}

		/// <summary>
		/// Both branches do the same work. The finally passes b to the base even when Release
		/// throws.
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

		/// <summary>
		/// Takes its block from the base helper NewMsg for the login type. This constructor leaves
		/// m_usFlag to whatever that helper records.
		/// </summary>
		public LoginMsg()
		{
			unsafe { m_pMsg = NewMsg<CLoginMsg>(MsgTypes.typeLoginMsg); }

		}

		#endregion non-wrapper methods
	}
	#endregion LoginMsg
}
