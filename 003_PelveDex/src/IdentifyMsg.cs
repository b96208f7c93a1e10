/*
 * Wraps a native identification message describing a process: its pid text, process type, local
 * host name, IP, port and thread id. Numbers are read and written in place. The pid can be set
 * through NativeMsg.SetString, while host name and IP are read-only.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class IdentifyMsg : BaseMsg
    {
        #region instance data

        unsafe CIdentifyMsg* m_pMsg = null;
        #endregion // instance data

        private void DestroyMsg()
        {
            FreeMsg();
        }

        public unsafe string m_strPid
        {
            get
            {
                // Reads straight from the string's _Bx._Buf member rather than through data() as
                // the other message wrappers do, copying up to the first null character.
                return new string(m_pMsg->m_pid.m_strValue._Bx._Buf);
            }
            set { NativeMsg.SetString(&m_pMsg->m_pid, value); }
        }

        public unsafe int m_nProcessType
        {
            get { return m_pMsg->m_nProcessType; }
            set { m_pMsg->m_nProcessType = value; }
        }
        public unsafe string m_strLocalHostName
        {
            get
            {
                return new string(m_pMsg->m_LocalHostName.m_strValue._Bx._Buf);
            }
        }
        public unsafe string m_strLocalIp
        {
            get
            {
                return new string(m_pMsg->m_LocalIp.m_strValue._Bx._Buf);
            }
        }
        public unsafe int m_nLocalPort
        {
            get { return m_pMsg->m_nLocalPort; }
            set { m_pMsg->m_nLocalPort = value; }
        }
        /// <summary>
        /// The thread id is an unsigned 32-bit value, so it ranges from 0 to 4,294,967,295 and
        /// never reads as negative.
        /// </summary>
        public unsafe uint m_dwThreadId
        {
            get { return m_pMsg->m_dwThreadId; }
            set { m_pMsg->m_dwThreadId = value; }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // FreeMsg runs first, and base.Dispose follows in the finally block with the same
            // flag.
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
