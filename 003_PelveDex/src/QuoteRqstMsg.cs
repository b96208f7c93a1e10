/*
 * Wraps a native quote request record, held through the pointer m_pMsg, so managed code can read
 * and set its fields. Every property goes straight to the native struct with no managed copy, and
 * disposal hands the record to FreeMsg before the base class cleans up.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class QuoteRqstMsg : BaseMsg
    {
        unsafe private CQuoteRqstMsg* m_pMsg;
        private void DestroyMsg() { FreeMsg(); }
        /// <summary>
        /// Each getter and setter dereferences m_pMsg without a null check, so the message must
        /// hold a live native record before any property is touched.
        /// </summary>
        public unsafe int m_nLevel
        {
            get { return m_pMsg->m_nLevel; }
            set { m_pMsg->m_nLevel = value; }
        }
        public unsafe int m_nRqstId
        {
            get { return m_pMsg->m_nRqstId; }
            set { m_pMsg->m_nRqstId = value; }
        }
        public unsafe bool m_bRegistering
        {
            get { return m_pMsg->m_bRegistering; }
            set { m_pMsg->m_bRegistering = value; }
        }
        public unsafe bool m_bSnapQuote
        {
            get { return m_pMsg->m_bSnapQuote; }
            set { m_pMsg->m_bSnapQuote = value; }
        }
        public unsafe sbyte m_chTimeSalesType
        {
            get { return m_pMsg->m_chTimeSalesType; }
            set { m_pMsg->m_chTimeSalesType = value; }
        }
        public unsafe sbyte m_chMarket
        {
            get { return m_pMsg->m_chMarket; }
            set { m_pMsg->m_chMarket = value; }
        }
        public unsafe int m_nFundamentalData
        {
            get { return m_pMsg->m_nFundamentalData; }
            set { m_pMsg->m_nFundamentalData = value; }
        }
        /// <summary>
        /// FreeMsg runs on both the Dispose path and the finalizer path, and the finally keeps
        /// base.Dispose(b) running even if FreeMsg throws.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions ]
        protected override void Dispose (bool b)
        {
            if( b)                                      // Dispose
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
            else                                        // Finalize
            {
                try	
                {
                    FreeMsg();
                }
                finally
                {
                    base.Dispose (b);
                }
            }
        }
    }
}
