/*
 * Exposes a native destination list reply read-only: the destination count, the station text and
 * m_DbsNo all come straight from the native record.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class DestListRplyMsg : BaseMsg
    {
        
        #region instance data
        unsafe CDestListRplyMsg* m_pMsg = null;

        unsafe __POSITION* m_pos = null;
        #endregion // instance data

        private void DestroyMsg()
        {
            FreeMsg();
        }

        /// <summary>
        /// Returns the count stored in the native message; it counts nothing itself.
        /// </summary>
        public unsafe int GetDestCount()
        {
            return m_pMsg->m_nDestCount;
        }

        public unsafe string m_strStation
        {
            // Copies the native characters up to the first null into a new string on each read.
            get { return new string((char*)m_pMsg->m_sStation.m_strValue); }
        }
        public unsafe int m_nDbsNo
        {
            get { return m_pMsg->m_DbsNo; }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // Both paths free the native message, then the finally block runs the base disposal
            // with the same flag.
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
