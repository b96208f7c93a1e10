/*
 * Wraps a native station configuration message: feature words, limits, lite-mode and tax codes,
 * the chart flag and user profile text, all read from the record at m_pMsg. Numeric and flag
 * properties read and write the native struct in place, and text properties copy a buffer into a
 * new string on each read. Quote entitlements live in a managed array instead of the native
 * record. Dispose and finalize both pass the record to FreeMsg.
 */
#pragma warning disable
namespace PelveDex
{
    public partial class StationConfigMsg : BaseMsg
    {
        /// <summary>
        /// Every property except m_QuoteEntitlements dereferences this pointer without a null
        /// check.
        /// </summary>
        unsafe private CStationConfigMsg* m_pMsg;
        /// <summary>
        /// Public and writable, so any caller can assign it; m_QuoteEntitlements hands back this
        /// same array.
        /// </summary>
        public int[] _quoteEntitlements;
        private void DestroyMsg() { FreeMsg(); }
        unsafe public string m_strStation
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acStation)); }
        }
        /// <summary>
        /// The eight feature words are separate 32-bit ints, read and written as they stand; no
        /// bits are combined or masked here.
        /// </summary>
        unsafe public int m_nFeatures
        {
            get { return m_pMsg->m_nFeatures; }
            set { m_pMsg->m_nFeatures = value; }
        }
        unsafe public int m_nFeatures2
        {
            get { return m_pMsg->m_nFeatures2; }
            set { m_pMsg->m_nFeatures2 = value; }
        }
        unsafe public int m_nFeature3
        {
            get { return m_pMsg->m_nFeature3; }
            set { m_pMsg->m_nFeature3 = value; }
        }
        unsafe public int m_nFeatures4
        {
            get { return m_pMsg->m_nFeatures4; }
            set { m_pMsg->m_nFeatures4 = value; }
        }
        unsafe public int m_nFeatures5
        {
            get { return m_pMsg->m_nFeatures5; }
            set { m_pMsg->m_nFeatures5 = value; }
        }
        unsafe public int m_nFeatures6
        {
            get { return m_pMsg->m_nFeatures6; }
            set { m_pMsg->m_nFeatures6 = value; }
        }
        unsafe public int m_nFeatures7
        {
            get { return m_pMsg->m_nFeatures7; }
            set { m_pMsg->m_nFeatures7 = value; }
        }
        unsafe public int m_nFeatures8
        {
            get { return m_pMsg->m_nFeatures8; }
            set { m_pMsg->m_nFeatures8 = value; }
        }
        unsafe public bool m_bChart
        {
            get { return m_pMsg->m_bChart; }
            set { m_pMsg->m_bChart = value; }
        }
        unsafe public int m_nEqQtyLmt
        {
            get { return m_pMsg->m_nEqQtyLmt; }
            set { m_pMsg->m_nEqQtyLmt = value; }
        }
        unsafe public double m_nEqDollarLmt
        {
            get { return m_pMsg->m_nEqDollarLmt; }
            set { m_pMsg->m_nEqDollarLmt = value; }
        }
        unsafe public int m_nSymbolLimit
        {
            get { return m_pMsg->m_nSymbolLimit; }
            set { m_pMsg->m_nSymbolLimit = value; }
        }
        unsafe public int m_nRegionFlags
        {
            get { return m_pMsg->m_nRegionFlags; }
            set { m_pMsg->m_nRegionFlags = value; }
        }
        /// <summary>
        /// Signed byte codes such as this one and m_chTaxCode are copied as raw values with no
        /// range check.
        /// </summary>
        unsafe public sbyte m_chLiteMode
        {
            get { return m_pMsg->m_chLiteMode; }
            set { m_pMsg->m_chLiteMode = value; }
        }
        unsafe public int m_nSymbolLimitLite
        {
            get { return m_pMsg->m_nSymbolLimitLite; }
            set { m_pMsg->m_nSymbolLimitLite = value; }
        }
        unsafe public int m_nMaxWndPerType
        {
            get { return m_pMsg->m_nMaxWndPerType; }
            set { m_pMsg->m_nMaxWndPerType = value; }
        }
        /// <summary>
        /// Text fields have no setter. Each read allocates a new string from the native buffer, so
        /// repeated reads in a loop each cost a copy.
        /// </summary>
        unsafe public string m_strExpireDateScanner
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acExpireDateScanner)); }
        }
        unsafe public sbyte m_chTaxCode
        {
            get { return m_pMsg->m_chTaxCode; }
            set { m_pMsg->m_chTaxCode = value; }
        }
        unsafe public string m_strName
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acName)); }
        }
        unsafe public string m_strEmail
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acEmail)); }
        }
        unsafe public string m_strCity
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acCity)); }
        }
        unsafe public string m_strState
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acState)); }
        }
        unsafe public string m_strCountry
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pMsg->m_acCountry)); }
        }
        /// <summary>
        /// Returns the _quoteEntitlements reference itself, not a copy, so changes made to the
        /// returned array show through this message.
        /// </summary>
        unsafe public int[] m_QuoteEntitlements
        { 
            get { return _quoteEntitlements; } 
        }
        /// <summary>
        /// Both branches call FreeMsg and then base.Dispose(b) in a finally, so base cleanup runs
        /// even if releasing the native record throws. The attribute lets this handler see
        /// corrupted-state exceptions such as access violations from native memory.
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
