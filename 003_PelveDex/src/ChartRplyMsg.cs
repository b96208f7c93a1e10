/*
 * Wraps a native chart reply and hands out its chart records one at a time as ChartItem wrappers.
 * The count comes from the reply's chart hash. GetFirstChartItem and GetNextChartItem each ask the
 * native message for a record pointer, so any walk position lives in the native message, not here.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class ChartRplyMsg : BaseMsg
    {

        #region instance data
        unsafe CChartRplyMsg* m_pMsg = null;
        #endregion // instance data

        private void DestroyMsg()
        {
            FreeMsg();
        }

        public unsafe int GetChartItemCount()
        {
            return m_pMsg->m_pChartHash.m_nCount;
        }
        
        /// <summary>
        /// Builds a fresh ChartItem on every call around whatever pointer the native call returns.
        /// The pointer is not checked, and ChartItem properties dereference it.
        /// </summary>
        public unsafe ChartItem GetFirstChartItem()
        {
            ChartItem pChartItem = new ChartItem();
            pChartItem.m_pItem = m_pMsg->GetFirstChartItem();

            return pChartItem;
        }

        public unsafe ChartItem GetNextChartItem()
        {
            ChartItem pChartItem = new ChartItem();
            pChartItem.m_pItem = m_pMsg->GetNextChartItem();

            return pChartItem;
        }
        public unsafe string m_strSym
        {
            // Casts the native buffer to char* and copies it up to the first null character.
            get { return new string((char *)m_pMsg->m_sSym.m_strValue); } 
        }
        public unsafe int m_nEntitlement
        {
            get { return m_pMsg->m_nEntitlement; }
            set { m_pMsg->m_nEntitlement = value; }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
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
