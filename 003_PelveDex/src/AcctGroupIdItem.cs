/*
 * Managed view of one native account-and-group record. Each property reads or writes the matching
 * field of the struct that m_pItem points to, and the object keeps no copy of its own. Number
 * properties write straight through to native memory. Text properties are read-only and build a
 * new string on every read. AcctListRplyMsg.GetFirstAcct and GetNextAcct create these objects and
 * set m_pItem, so call isNull before touching any property.
 */
using System;

namespace PelveDex
{
    unsafe public class AcctGroupIdItem
    {
        public CAcctGroupIdItem* m_pItem;

        unsafe public string m_strAcct { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szAcct))); } }
        unsafe public string m_strDescription { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szDescription))); } }
        unsafe public string m_strGroupId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szGroupId))); } }
        unsafe public string m_strBoGroupId { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szBoGroupId))); } }
        unsafe public Double m_fNetLiq { get { return m_pItem->m_fNetLiq; } set { m_pItem->m_fNetLiq = value; } }
        unsafe public Double m_fMaintExcess { get { return m_pItem->m_fMaintExcess; } set { m_pItem->m_fMaintExcess = value; } }
        unsafe public Int32 m_nSeqNo { get { return m_pItem->m_nSeqNo; } set { m_pItem->m_nSeqNo = value; } }
        unsafe public string m_strCommName { get { return new string(NativeMsg.GetStringBuffer(&(m_pItem->m_szCommName))); } }
        unsafe public Double m_fEquity { get { return m_pItem->m_fEquity; } set { m_pItem->m_fEquity = value; } }
        unsafe public Double m_fSMA { get { return m_pItem->m_fSMA; } set { m_pItem->m_fSMA = value; } }
        unsafe public Double m_fCashAvailable { get { return m_pItem->m_fCashAvailable; } set { m_pItem->m_fCashAvailable = value; } }

        /// <summary>
        /// Only compares the pointer with null; a non-null pointer is not checked any further.
        /// </summary>
        unsafe public Boolean isNull() { return (m_pItem == null); }
    }
}
