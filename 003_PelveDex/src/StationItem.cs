/*
 * Presents one native station record from a station list reply as a managed object, plus a managed
 * list of routing wrappers for that station. The list starts empty in the constructor and is
 * filled by StationListRplyMsg when it walks the station's routing nodes. Numeric and flag
 * properties read and write the native record in place, and text properties copy a buffer into a
 * new string on every read. Quote entitlements are gathered from four native mask fields into a
 * new array. Check isNull() before reading any property.
 */
using System.Collections.Generic;

#pragma warning disable
namespace PelveDex
{
    unsafe public class StationItem
    {
        /// <summary>
        /// Public raw pointer assigned by the reply message; it may be null, and no property checks
        /// it.
        /// </summary>
        unsafe public CStationItem* m_pItem;
        /// <summary>
        /// Created empty here so callers can enumerate it even for a null station. Its entries hold
        /// pointers into native routing records, not copies.
        /// </summary>
        public List<RoutingItem> m_listRouting;
        public StationItem()
        {
            m_listRouting = new List<RoutingItem>();
        }
        /// <summary>
        /// Each text property has only a getter and returns a fresh string on every call.
        /// </summary>
        unsafe public string m_strStation
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acStation)); }
        }
        unsafe public string m_strDescription
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acDesc)); }
        }
        unsafe public sbyte m_chStationType
        {
            get { return m_pItem->m_chStationType; }
            set { m_pItem->m_chStationType = value; }
        }
        unsafe public bool m_bAllowAcctMaint
        {
            get { return m_pItem->m_bAllowAcctMaint; }
            set { m_pItem->m_bAllowAcctMaint = value; }
        }
        unsafe public string m_strPassword
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acPassword)); }
        }
        /// <summary>
        /// Reads and writes the native m_nShareMultiplier field. The property name and the field
        /// name differ, so search for the field name when tracing the native side.
        /// </summary>
        unsafe public int m_nShareLimit
        {
            get { return m_pItem->m_nShareMultiplier; }
            set { m_pItem->m_nShareMultiplier = value; }
        }
        /// <summary>
        /// Backed by the native m_nDollarMultiplier field and returned as a double.
        /// </summary>
        unsafe public double m_fDollarLimit
        {
            get { return m_pItem->m_nDollarMultiplier; }
            set { m_pItem->m_nDollarMultiplier = value; }
        }
        unsafe public int m_nStatus
        {
            get { return m_pItem->m_nStatus; }
            set { m_pItem->m_nStatus = value; }
        }
        unsafe public sbyte m_chLiteMode
        {
            get { return m_pItem->m_chLiteMode; }
            set { m_pItem->m_chLiteMode = value; }
        }
        /// <summary>
        /// Builds a new four-element array on each read: index 0 holds the level 1 filter mask, up
        /// to index 3 for level 4. Writing into the returned array does not change the native
        /// record, and there is no setter.
        /// </summary>
        unsafe public int[] m_QuoteEntitlements
        {
            get { int[] t = new int[4];
                  t[0] = m_pItem->m_nLevel1FilterMask;
                  t[1] = m_pItem->m_nLevel2FilterMask;
                  t[2] = m_pItem->m_nLevel3FilterMask;
                  t[3] = m_pItem->m_nLevel4FilterMask;
                  return t;
                }
        }
        /// <summary>
        /// Feature words are passed through as whole ints; any bit meaning is left to callers.
        /// </summary>
        unsafe public int m_nFeatures
        {
            get { return m_pItem->m_nFeatures; }
            set { m_pItem->m_nFeatures = value; }
        }
        unsafe public int m_nFeatures2
        {
            get { return m_pItem->m_nFeatures2; }
            set { m_pItem->m_nFeatures2 = value; }
        }
        unsafe public int m_nFeatures3
        {
            get { return m_pItem->m_nFeatures3; }
            set { m_pItem->m_nFeatures3 = value; }
        }
        unsafe public int m_nFeatures4
        {
            get { return m_pItem->m_nFeatures4; }
            set { m_pItem->m_nFeatures4 = value; }
        }
        unsafe public int m_nFeatures5
        {
            get { return m_pItem->m_nFeatures5; }
            set { m_pItem->m_nFeatures5 = value; }
        }
        unsafe public int m_nFeatures6
        {
            get { return m_pItem->m_nFeatures6; }
            set { m_pItem->m_nFeatures6 = value; }
        }
        unsafe public int m_nFeatures7
        {
            get { return m_pItem->m_nFeatures7; }
            set { m_pItem->m_nFeatures7 = value; }
        }
        unsafe public int m_nFeatures8
        {
            get { return m_pItem->m_nFeatures8; }
            set { m_pItem->m_nFeatures8 = value; }
        }

        unsafe public bool m_bChart
        {
            get { return m_pItem->m_bChart; }
            set { m_pItem->m_bChart = value; }
        }

        unsafe public bool m_bLoggedIn
        {
            get { return m_pItem->m_bLoggedIn; }
            set { m_pItem->m_bLoggedIn = value; }
        }

        /// <summary>
        /// Expiry dates come back as the raw text in the native buffers; no parsing or date
        /// conversion happens here.
        /// </summary>
        unsafe public string m_strExpireDate
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acExpireDate)); }
        }
        unsafe public string m_strExpireDateLite
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acExpireDateLite)); }
        }
        unsafe public string m_strExpireDateScanner
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acExpireDateScanner)); }
        }
        unsafe public string m_strNotes
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acNotes)); }
        }
        /// <summary>
        /// Symbol limits and m_nMaxWndPerType are plain ints, read and written in place with no
        /// bounds checks.
        /// </summary>
        unsafe public int m_nSymbolLimit
        {
            get { return m_pItem->m_nSymbolLimit; }
            set { m_pItem->m_nSymbolLimit = value; }
        }
        unsafe public int m_nSymbolLimitLite
        {
            get { return m_pItem->m_nSymbolLimitLite; }
            set { m_pItem->m_nSymbolLimitLite = value; }
        }
        /// <summary>
        /// The five firm fields are independent buffers, each read separately.
        /// </summary>
        unsafe public string m_strFirm
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acFirm)); }
        }
        unsafe public string m_strFirm2
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acFirm2)); }
        }
        unsafe public string m_strFirm3
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acFirm3)); }
        }
        unsafe public string m_strFirm4
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acFirm4)); }
        }
        unsafe public string m_strFirm5
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acFirm5)); }
        }
        unsafe public string m_strLargeTraderId
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acLargetrId)); }
        }
        unsafe public int m_nMaxWndPerType
        {
            get { return m_pItem->m_nMaxWndPerType; }
            set { m_pItem->m_nMaxWndPerType = value; }
        }
        unsafe public sbyte m_chTaxCode
        {
            get { return m_pItem->m_chTaxCode; }
            set { m_pItem->m_chTaxCode = value; }
        }
        unsafe public string m_strName
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acName)); }
        }
        unsafe public string m_strEmail
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acEmail)); }
        }
        unsafe public string m_strCity
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acCity)); }
        }
        unsafe public string m_strState
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acState)); }
        }
        unsafe public string m_strCountry
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acCountry)); }
        }
        /// <summary>
        /// Region flags are a raw int passed through without masking.
        /// </summary>
        unsafe public int m_nRegionFlags
        {
            get { return m_pItem->m_nRegionFlags; }
            set { m_pItem->m_nRegionFlags = value; }
        }
        /// <summary>
        /// User1 to User5 are free text buffers, read the same way as the other strings.
        /// </summary>
        unsafe public string m_strUser1
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acUser1)); }
        }
        unsafe public string m_strUser2
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acUser2)); }
        }
        unsafe public string m_strUser3
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acUser3)); }
        }
        unsafe public string m_strUser4
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acUser4)); }
        }
        unsafe public string m_strUser5
        {
            get { return new string(NativeMsg.GetStringBuffer (&m_pItem->m_acUser5)); }
        }
        /// <summary>
        /// True when the station wrapper has no native record, which happens when the reply's first
        /// or next call gives null; in that case m_listRouting stays empty.
        /// </summary>
        unsafe public bool isNull() { return m_pItem == null; }
    }
}
