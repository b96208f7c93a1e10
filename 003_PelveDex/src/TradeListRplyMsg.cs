/*
 * Wraps a native trade list reply. It provides its record count, a first/next walk that hands out
 * TradeUpdateItem wrappers over native records, and its request fields, and it frees the native
 * message before base disposal.
 */
using System;
using System.Runtime.InteropServices;

namespace PelveDex
{
	public unsafe partial class TradeListRplyMsg : BaseMsg
	{
		private unsafe CTradeListRplyMsg* m_pMsg;

		/// <summary>
		/// Reads the count field stored in the native message directly rather than counting items
		/// by walking them.
		/// </summary>
		public int GetTradeUpdateItemCount()
		{
			return m_pMsg->m_cRecordCnt;
		}

		/// <summary>
		/// Each call allocates a new wrapper around whatever pointer NativeMsg returns, so callers
		/// should check isNull before reading fields.
		/// </summary>
		public TradeUpdateItem GetFirstTradeUpdateItem()
		{
			TradeUpdateItem	item = new TradeUpdateItem();

			item.m_pItem = NativeMsg.FirstTradeUpdateItem(m_pMsg);
			return item;
		}

		/// <summary>
		/// Only the message pointer is passed, so this class holds no position between calls. Each
		/// call returns a new wrapper whose pointer callers should test with isNull.
		/// </summary>
		public TradeUpdateItem GetNextTradeUpdateItem()
		{
			TradeUpdateItem	item = new TradeUpdateItem();

			item.m_pItem = NativeMsg.NextTradeUpdateItem(m_pMsg);
			return item;
		}

		public unsafe String m_strStation { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achStation))); } }
		public unsafe String m_strAcct { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achAcct))); } }
		public unsafe String m_strSym { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achSym))); } }
		public unsafe String m_strDate { get { return new String(NativeMsg.GetStringBuffer(&(m_pMsg->m_achDate))); } }
		public sbyte m_chRqstType { get { return m_pMsg->m_chRqstType; } set { m_pMsg->m_chRqstType = value; } }
		public int m_nRqstRecordId { get { return m_pMsg->m_nRqstRecordId; } set { m_pMsg->m_nRqstRecordId = value; } }
		public int m_nRqstRecordCnt { get { return m_pMsg->m_nRqstRecordCnt; } set { m_pMsg->m_nRqstRecordCnt = value; } }
		public int m_nDbsNo { get { return m_pMsg->m_nDbsNo; } set { m_pMsg->m_nDbsNo = value; } }

		private void DestroyMsg()
		{
			FreeMsg();
		}

		/// <summary>
		/// Lets corrupted-state exceptions from native FreeMsg reach the finally, so base.Dispose
		/// still runs.
		/// </summary>
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		override protected void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			try
			{
				DestroyMsg();
			}

			finally
			{
				base.Dispose(b);
			}
		}
	}
}
