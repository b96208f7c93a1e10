/*
 * Wraps a native destination list request whose only exposed field, the station, is read-only
 * text. Dispose frees the native message and then runs the base disposal.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class DestListRqstMsg : BaseMsg
    {

        #region instance data
        unsafe CDestListRqstMsg* m_pMsg = null;
        #endregion // instance data

        private void DestroyMsg()
        {
            FreeMsg();
        }

        public unsafe string m_strStation
        {
            // Casts the native buffer to char* and copies characters up to the first null into a
            // new string on each read.
            get { return new string((char *)m_pMsg->m_sStation.m_strValue); } 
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
