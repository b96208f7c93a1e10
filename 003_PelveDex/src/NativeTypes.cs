using System;
using System.Runtime.InteropServices;

namespace PelveDex
{
    /// <summary>
    /// The header every native message record starts with: framing (encoding, lengths, type, body
    /// start), the routing info of the sender, and the received text (m_pszMsg, owned by the
    /// record).
    /// </summary>
    public unsafe struct CBaseMsg
    {
        public sbyte m_chEncoding;
        public int m_nMsgLen;
        public int m_nMsgBodyLen;
        public int m_nMsgType;
        public int m_nStartOfMsgBody;
        public CSZ m_strSourceHostName;
        public CSZ m_strSourceIp;
        public int m_nSourcePort;
        public uint m_nSourceThreadId;
        public int m_nDbsNo;
        public sbyte* m_pszMsg;
        public sbyte m_chInstrument;
        public byte m_bReject;
        public int m_nRejectReason;
    }

    /// <summary>
    /// A zero-terminated char string held inline.
    /// </summary>
    public unsafe struct CSZ
    {
        public const int CAPACITY = 64;
        public fixed sbyte m_chBuffer[CAPACITY];
    }

    /// <summary>
    /// The inline buffer of a CStringValue.
    /// </summary>
    public unsafe struct CStringBuffer
    {
        public const int CAPACITY = 256;
        public fixed char _Buf[CAPACITY];
    }

    /// <summary>
    /// A zero-terminated wide string stored inline in _Bx._Buf; data() and a (char*) cast both
    /// point at that buffer.
    /// </summary>
    public unsafe struct CStringValue
    {
        public CStringBuffer _Bx;

        public char* data()
        {
            fixed (char* p = _Bx._Buf)
                return p;
        }

        // Taken by reference, so the pointer is into the record itself and not into a copy.
        public static implicit operator char*(in CStringValue s)
        {
            fixed (CStringValue* p = &s)
                return p->_Bx._Buf;
        }
    }

    public struct CSTRING
    {
        public CStringValue m_strValue;
    }

    /// <summary>
    /// A time as text, e.g. "yyyyMMddHHmm".
    /// </summary>
    public struct CTIME
    {
        public CStringValue m_strTime;
    }

    /// <summary>
    /// One node of an item list; data points at the item, allocated in the same block.
    /// </summary>
    public unsafe struct __POSITION
    {
        public __POSITION* next;
        public void* data;
    }

    /// <summary>
    /// A list of items owned by the record that holds it, with the position of the running
    /// GetFirst/GetNext walk.
    /// </summary>
    public unsafe struct CItemList
    {
        public __POSITION* m_pHead;
        public __POSITION* m_pTail;
        public __POSITION* m_pPos;
        public int m_nCount;
    }

    /// <summary>
    /// Names the item record a CItemList field holds.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public sealed class ItemsAttribute : Attribute
    {
        public Type ItemType { get; }
        public ItemsAttribute(Type tItem) { ItemType = tItem; }
    }

    /// <summary>
    /// QuoteMsg's valid-field bits, group 1.
    /// </summary>
    public struct CQuoteValidFields1
    {
        public int m_nBits;
        public bool m_bLastPrice { get { return Bit(0); } set { Set(0, value); } }
        public bool m_bBidPrice { get { return Bit(1); } set { Set(1, value); } }
        public bool m_bAskPrice { get { return Bit(2); } set { Set(2, value); } }
        public bool m_bOpenPrice { get { return Bit(3); } set { Set(3, value); } }
        public bool m_bHighPrice { get { return Bit(4); } set { Set(4, value); } }
        public bool m_bLowPrice { get { return Bit(5); } set { Set(5, value); } }
        public bool m_bPrePostLastPrice { get { return Bit(6); } set { Set(6, value); } }
        public bool m_bCumValue { get { return Bit(7); } set { Set(7, value); } }
        bool Bit(int n) { return Utils.IsFlagSet(n, m_nBits); }
        void Set(int n, bool b) { m_nBits = b ? (m_nBits | (1 << n)) : (m_nBits & ~(1 << n)); }
    }

    /// <summary>
    /// QuoteMsg's valid-field bits, group 2.
    /// </summary>
    public struct CQuoteValidFields2
    {
        public int m_nBits;
        public bool m_bUp { get { return Bit(0); } set { Set(0, value); } }
        public bool m_bUnchanged { get { return Bit(1); } set { Set(1, value); } }
        public bool m_bDown { get { return Bit(2); } set { Set(2, value); } }
        bool Bit(int n) { return Utils.IsFlagSet(n, m_nBits); }
        void Set(int n, bool b) { m_nBits = b ? (m_nBits | (1 << n)) : (m_nBits & ~(1 << n)); }
    }

    /// <summary>
    /// QuoteMsg's flag bits, group 2.
    /// </summary>
    public struct CQuoteFlags2
    {
        public int m_nBits;
        public bool m_bBovespaAuction { get { return Utils.IsFlagSet(0, m_nBits); } }
    }

    /// <summary>
    /// One symbol of a quote request (QuoteRqstMsg.AddSym).
    /// </summary>
    public unsafe struct CQuoteSymItem
    {
        public fixed sbyte m_strSym[64];
        public sbyte m_chExch;
    }

    /// <summary>
    /// One name of a list of names (StationUpdateMsg's accounts, stations and commissions).
    /// </summary>
    public struct CNameItem
    {
        public CSZ m_szName;
    }

    /// <summary>
    /// The native form of a MarginTierItem.
    /// </summary>
    public struct CMarginTierItem
    {
        public sbyte m_chInstrument;
        public CSZ m_szAcct;
        public sbyte m_chSide;
        public double m_fFloorPrice;
        public sbyte m_chType1;
        public double m_fValue1;
        public sbyte m_chType2;
        public double m_fValue2;
    }
}
