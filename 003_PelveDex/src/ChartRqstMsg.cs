/*
 * Wraps a native chart request so callers can fill in symbol, time range, exchange and sizing
 * settings. String properties copy text out into a new managed string and write text back through
 * NativeMsg.SetString on the address of the native field. Numeric and byte properties act directly
 * on the record. Dispose releases the native message through FreeMsg before the base disposal.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class ChartRqstMsg : BaseMsg
    {
        #region instance data

        /// <summary>
        /// Native request message; string fields are copied out of it and into it, and numeric
        /// fields are written straight into it.
        /// </summary>
        unsafe CChartRqstMsg* m_pMsg = null;
        #endregion // instance data

        /// <summary>
        /// Releases the native message, the same single step each Dispose branch takes.
        /// </summary>
        private void DestroyMsg()
        {
            FreeMsg();
        }

        public unsafe string m_strSym
        {
            get { return new string(m_pMsg->m_sSym.m_strValue.data()); }
            // Passes the address of the native string field so SetString can replace its contents
            // in place; the getter then returns a copy of what was stored.
            set { NativeMsg.SetString(&m_pMsg->m_sSym, value); }
         }
        /// <summary>
        /// Start and end times are separate fields, and nothing here checks that the start precedes
        /// the end.
        /// </summary>
        public unsafe string m_strEndTime
        {
            get { return new string(m_pMsg->m_sEndTime.m_strValue.data()); }
            set { NativeMsg.SetString(&m_pMsg->m_sEndTime, value); }
        }
        public unsafe string m_strStartTime
        {
            get { return new string(m_pMsg->m_sStartTime.m_strValue.data()); }
            set { NativeMsg.SetString(&m_pMsg->m_sStartTime, value); }
        }
        public unsafe string m_strId
        {
            get { return new string(m_pMsg->m_sId.m_strValue.data()); }
            set { NativeMsg.SetString(&m_pMsg->m_sId, value); }
        }
        public unsafe sbyte m_chExch
        {
            get { return m_pMsg->m_chExch; }
            set { m_pMsg->m_chExch = value; }
        }
        public unsafe sbyte m_chRqstType
        {
            get { return m_pMsg->m_chRqstType; }
            set { m_pMsg->m_chRqstType = value; }
        }
        /// <summary>
        /// m_nRqstFields is stored and returned unchanged; the wrapper does not interpret its
        /// value.
        /// </summary>
        public unsafe int m_nRqstFields
        {
            get { return m_pMsg->m_nRqstFields; }
            set { m_pMsg->m_nRqstFields = value; }
        }
        public unsafe int m_nDuration
        {
            get { return m_pMsg->m_nDuration; }
            set { m_pMsg->m_nDuration = value; }
        }
        public unsafe int m_nGranularity
        {
            get { return m_pMsg->m_nGranularity; }
            set { m_pMsg->m_nGranularity = value; }
        }
        public unsafe int m_nInterval
        {
            get { return m_pMsg->m_nInterval; }
            set { m_pMsg->m_nInterval = value; }
        }
        public unsafe int m_nRecordId
        {
            get { return m_pMsg->m_nRecordId; }
            set { m_pMsg->m_nRecordId = value; }
        }
        public unsafe int m_nMinItems
        {
            get { return m_pMsg->m_nMinItems; }
            set { m_pMsg->m_nMinItems = value; }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // Both branches free the native message and then, in a finally block, pass the same
            // flag to the base disposal, so it runs even if FreeMsg throws.
            if (b)
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(true);
                }
            else
                try
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose(false);
                }
        }
    };
}
