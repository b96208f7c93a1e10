/*
 * Gives managed access to one native chart record through the public m_pItem pointer, which starts
 * null and must be set before any property is used. Numeric properties read and write the record
 * in place, while m_strTime and m_strId return copies.
 */
using System.Runtime.CompilerServices;

namespace PelveDex
{
    public class ChartItem
    {
        /// <summary>
        /// Holds no ownership: ChartItem has no disposal, so the record's memory is never freed
        /// through this wrapper.
        /// </summary>
        public unsafe CChartItem* m_pItem = null;

        public unsafe int m_nVolume
        {
            get { return m_pItem->m_nVolume; }
            set { m_pItem->m_nVolume = value; }
        }
        public unsafe double m_fHighPrice
        {
            get { return m_pItem->m_fHighPrice; }
            set { m_pItem->m_fHighPrice = value; }
        }
        public unsafe double m_fLowPrice
        {
            get { return m_pItem->m_fLowPrice; }
            set { m_pItem->m_fLowPrice = value; }
        }
        public unsafe double m_fInPrice
        {
            get { return m_pItem->m_fInPrice; }
            set { m_pItem->m_fInPrice = value; }
        }
        public unsafe double m_fOutPrice
        {
            get { return m_pItem->m_fOutPrice; }
            set { m_pItem->m_fOutPrice = value; }
        }
        public unsafe string m_strTime
        {
            // Reads the text of the native time value; the returned string does not follow
            // later changes to the record.
            get { return new string(m_pItem->m_tm.m_strTime.data()); }
        }
        public unsafe string m_strId
        {
            get { return new string(m_pItem->m_sId.m_strValue.data()); }
        }
        /// <summary>
        /// The record id is stored as given; nothing here checks it for uniqueness.
        /// </summary>
        public unsafe int m_nRecordId
        {
            get { return m_pItem->m_nRecordId; }
            set { m_pItem->m_nRecordId = value; }
        }
    };
}
