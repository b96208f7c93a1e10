/*
 * Wraps a generic native message carrying an integer action code and one text value. The action is
 * read and written in place; the text goes out as a copy and comes back through
 * NativeMsg.SetString.
 */
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace PelveDex
{
    public partial class GeneralMsg : BaseMsg
    {
        #region instance data

        unsafe CGeneralMsg* m_pMsg = null;
        #endregion // instance data

        private void DestroyMsg()
        {
            FreeMsg();
        }

        public unsafe int m_nAction
        {
            // The action code is stored as given; no set of valid codes is enforced here.
            get { return m_pMsg->m_nAction; }
            set { m_pMsg->m_nAction = value; }
        }
        public unsafe string m_strValue
        {
            // Returns a new managed copy on each read; the setter writes it into the record.
            get { return new string((char *)m_pMsg->m_sValue.m_strValue); } 
            set { NativeMsg.SetString(&m_pMsg->m_sValue, value); }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
        {
            // Frees the native message in either path before the base disposal, which the finally
            // block guarantees to run.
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
