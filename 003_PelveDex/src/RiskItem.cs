/*
 * Presents one native risk-limit record as a managed object: m_pItem points at the record, numeric
 * properties read and write it in place, and string properties copy a text buffer out on each
 * read. The wrapper is handed out by the risk list reply, which may set a null pointer, so
 * isNull() is the check to make before touching any property.
 */
#pragma warning disable
namespace PelveDex
{
    public class RiskItem
    {
        /// <summary>
        /// Public raw pointer set by whoever creates the wrapper; no property here checks it for
        /// null.
        /// </summary>
        unsafe public CRiskItem* m_pItem;
        /// <summary>
        /// Each read builds a new string from the native buffer, and there is no setter, so account
        /// text can't be changed through this class.
        /// </summary>
        unsafe public string m_strAcct
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pItem->m_acAcct)); }
        }
        unsafe public string m_strDest
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pItem->m_acDestination)); }
        }
        unsafe public string m_strProduct
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pItem->m_acProduct)); }
        }
        unsafe public sbyte m_chType
        {
            get { return m_pItem->m_chType; }
            set { m_pItem->m_chType = value; }
        }
        unsafe public double m_fMargin
        {
            get { return m_pItem->m_fMargin; }
            set { m_pItem->m_fMargin = value; }
        }
        unsafe public int m_nMarginAdj
        {
            get { return m_pItem->m_nMarginAdj; }
            set { m_pItem->m_nMarginAdj = value; }
        }
        unsafe public int m_nQtyLmt
        {
            get { return m_pItem->m_nQtyLmt; }
            set { m_pItem->m_nQtyLmt = value; }
        }
        unsafe public int m_nPosLmt
        {
            get { return m_pItem->m_nPosLmt; }
            set { m_pItem->m_nPosLmt = value; }
        }
        unsafe public double m_fDollarLmt
        {
            get { return m_pItem->m_fDollarLmt; }
            set { m_pItem->m_fDollarLmt = value; }
        }
        unsafe public double m_fDayMulti
        {
            get { return m_pItem->m_fDayMulti; }
            set { m_pItem->m_fDayMulti = value; }
        }
        unsafe public double m_fNightMulti
        {
            get { return m_pItem->m_fNightMulti; }
            set { m_pItem->m_fNightMulti = value; }
        }
        unsafe public double m_fPositionCostLmt
        {
            get { return m_pItem->m_fPosCostLmt; }
            set { m_pItem->m_fPosCostLmt = value; }
        }
        unsafe public int m_nOpenOrderLmt
        {
            get { return m_pItem->m_nOpenOrderLmt; }
            set { m_pItem->m_nOpenOrderLmt = value; }
        }
        /// <summary>
        /// True when the wrapper holds no native record.
        /// </summary>
        unsafe public bool isNull() { return m_pItem == null; }
    }
}
