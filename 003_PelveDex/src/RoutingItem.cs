/*
 * Wraps one native routing record through a public pointer: destination and giveup come out as
 * fresh strings, the instrument code reads and writes in place, and isNull() must be checked
 * first.
 */
#pragma warning disable
namespace PelveDex
{
    public class RoutingItem
    {
        unsafe public CRoutingItem* m_pItem;
        unsafe public string m_strDest
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pItem->m_acDestination)); }
        }
        unsafe public string m_strGiveup
        {
            get { return new string(NativeMsg.GetStringBuffer(&m_pItem->m_acGiveup)); }
        }
        unsafe public sbyte m_chInstrument
        {
            get { return m_pItem->m_chInstrument; }
            set { m_pItem->m_chInstrument = value; }
        }
        unsafe public bool isNull() { return m_pItem == null; }
    }
}
