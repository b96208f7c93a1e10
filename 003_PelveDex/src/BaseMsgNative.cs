using System;
using IntImath;

namespace PelveDex
{
    /// <summary>
    /// BaseMsg's native half: the record it owns or borrows, its lifetime, and the wire.
    /// </summary>
    public partial class BaseMsg
    {
        #region ownership
        /// <summary>
        /// ElledorMessage.FLAG_* bits; FLAG_NO_DELETE marks a record this wrapper borrows.
        /// </summary>
        public ushort m_usFlag;

        /// <summary>
        /// The record type m_pMsg points at; it starts with the CBaseMsg header.
        /// </summary>
        Type m_tRecord = typeof(CBaseMsg);

        /// <summary>
        /// A bare header, as DataSocketNet fills it from a received header.
        /// </summary>
        public unsafe BaseMsg()
        {
            m_bCallDtor = true;
            m_pMsg = (CBaseMsg*)NativeMsg.Alloc(sizeof(CBaseMsg));
        }

        ~BaseMsg()
        {
            Dispose(false);
        }

        /// <summary>
        /// A new zeroed record of the message type, owned by this wrapper, in place of the bare
        /// header a wrapper made through BaseMsg() holds.
        /// </summary>
        protected unsafe T* NewMsg<T>(MsgTypes nMsgType) where T : unmanaged
        {
            FreeMsg();
            T* p = (T*)NativeMsg.Alloc(sizeof(T));
            m_pMsg = (CBaseMsg*)p;
            m_tRecord = typeof(T);
            m_pMsg->m_nMsgType = (int)nMsgType;
            return p;
        }

        /// <summary>
        /// Takes over a received message: its header and received text move into a new record
        /// owned by this wrapper, and msg borrows that record from then on (FLAG_NO_DELETE).
        /// </summary>
        protected unsafe T* TakeMsg<T>(BaseMsg msg) where T : unmanaged
        {
            T* p = (T*)NativeMsg.Alloc(sizeof(T));
            *(CBaseMsg*)p = *msg.m_pMsg;
            msg.m_pMsg->m_pszMsg = null;
            msg.FreeMsg();
            msg.m_pMsg = (CBaseMsg*)p;
            msg.m_tRecord = typeof(CBaseMsg);
            msg.m_usFlag |= ElledorMessage.FLAG_NO_DELETE;
            m_pMsg = (CBaseMsg*)p;
            m_tRecord = typeof(T);
            return p;
        }

        /// <summary>
        /// Frees the record with what it owns (received text, item lists) unless it is borrowed;
        /// the wrapper is null afterwards.
        /// </summary>
        protected unsafe void FreeMsg()
        {
            if (m_pMsg != null && (m_usFlag & ElledorMessage.FLAG_NO_DELETE) == 0)
            {
                if (m_bCallDtor)
                    WireCodec.DestroyContents(m_pMsg, m_tRecord);
                NativeMsg.Free(m_pMsg);
            }
            m_pMsg = null;
        }

        public unsafe bool isNull()
        {
            return m_pMsg == null;
        }

        /// <summary>
        /// Gives a wrapper that borrows its record a copy of its own (FLAG_NATIVE_MEMORY picks
        /// ElledorMessage.malloc for it); an owned record stays as it is.
        /// </summary>
        public unsafe virtual void Detach()
        {
            if ((m_usFlag & ElledorMessage.FLAG_NO_DELETE) == 0)
                return;
            int cb = WireCodec.SizeOf(m_tRecord);
            IntPtr pNew = (m_usFlag & ElledorMessage.FLAG_NATIVE_MEMORY) != 0
                ? (IntPtr)ElledorMessage.malloc(cb) : (IntPtr)malloc(cb);
            memmove(pNew, (IntPtr)m_pMsg, new UIntPtr((uint)cb));
            m_usFlag &= (ushort)~ElledorMessage.FLAG_NO_DELETE;
        }

        protected unsafe void* malloc(int cb)
        {
            return NativeMsg.Alloc(cb);
        }

        /// <summary>
        /// Freeing the record this wrapper holds frees it as FreeMsg does; any other
        /// block is just freed.
        /// </summary>
        protected unsafe void free(void* p)
        {
            if (p == m_pMsg)
                FreeMsg();
            else
                NativeMsg.Free(p);
        }

        /// <summary>
        /// Copies cb bytes. Copying the record this wrapper holds moves the wrapper to the copy,
        /// and the copy gets its own received text and item lists.
        /// </summary>
        protected unsafe void memmove(IntPtr pDst, IntPtr pSrc, UIntPtr cb)
        {
            Buffer.MemoryCopy((void*)pSrc, (void*)pDst, (long)cb.ToUInt64(), (long)cb.ToUInt64());
            if ((CBaseMsg*)pSrc == m_pMsg)
            {
                m_pMsg = (CBaseMsg*)pDst;
                WireCodec.CopyContents((void*)pDst, m_tRecord);
            }
        }
        #endregion

        #region the wire
        public const int ELLEDOR_MSG_HEADER2_LEN = 11;

        /// <summary>
        /// Encodes the message into str: the header of its encoding (encoding 1 unless
        /// m_chEncoding is ELLEDOR_MSG_TYPE_2), then the body with the routing info.
        /// </summary>
        public unsafe void ElledorEncode(ref string str)
        {
            OnEncoding();
            string strBody = WireCodec.EncodeBody(m_pMsg, m_tRecord);
            int nType = m_pMsg->m_nMsgType;
            string strHeader;
            if (m_pMsg->m_chEncoding == MsgEncoding.ELLEDOR_MSG_TYPE_2)
                strHeader = (char)MsgEncoding.ELLEDOR_MSG_TYPE_2 + strBody.Length.ToString("D6") + nType.ToString("D4");
            else
            {
                m_pMsg->m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_1;
                strHeader = "1=" + strBody.Length.ToString("D6") + "~2=" + nType.ToString("D4") + "~";
            }
            m_pMsg->m_nMsgBodyLen = strBody.Length;
            m_pMsg->m_nStartOfMsgBody = strHeader.Length;
            m_pMsg->m_nMsgLen = strHeader.Length + strBody.Length;
            str = strHeader + strBody;
        }

        /// <summary>
        /// Reads an encoding-2 header, ELLEDOR_MSG_TYPE_2 then the body length in 6 digits and the
        /// type in 4, from the nBytes bytes at data[index]. Returns 0 with the lengths, type,
        /// encoding and body start set; 1 while fewer than 11 bytes are there; 2 for a header
        /// that is not one.
        /// </summary>
        public unsafe int ElledorDecodeHeader2(ref byte[] data, int index, int nBytes)
        {
            if (nBytes < ELLEDOR_MSG_HEADER2_LEN || data.Length < index + ELLEDOR_MSG_HEADER2_LEN)
                return 1;
            if (data[index] != MsgEncoding.ELLEDOR_MSG_TYPE_2)
                return 2;
            int nBodyLen = 0, nType = 0;
            for (int i = 1; i < ELLEDOR_MSG_HEADER2_LEN; i++)
            {
                int nDigit = data[index + i] - '0';
                if (nDigit < 0 || nDigit > 9)
                    return 2;
                if (i <= 6)
                    nBodyLen = nBodyLen * 10 + nDigit;
                else
                    nType = nType * 10 + nDigit;
            }
            m_pMsg->m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_2;
            m_pMsg->m_nMsgBodyLen = nBodyLen;
            m_pMsg->m_nMsgType = nType;
            m_pMsg->m_nStartOfMsgBody = ELLEDOR_MSG_HEADER2_LEN;
            m_pMsg->m_nMsgLen = ELLEDOR_MSG_HEADER2_LEN + nBodyLen;
            return 0;
        }

        /// <summary>
        /// Keeps a copy of the whole message, m_nMsgLen bytes from data[index], as the received
        /// text the decoders read (m_pszMsg).
        /// </summary>
        public unsafe void SetMsgStr(ref byte[] data, int index)
        {
            int cb = Math.Max(0, Math.Min(m_pMsg->m_nMsgLen, data.Length - index));
            sbyte* p = (sbyte*)NativeMsg.Alloc(cb + 1);
            for (int i = 0; i < cb; i++)
                p[i] = (sbyte)data[index + i];
            NativeMsg.Free(m_pMsg->m_pszMsg);
            m_pMsg->m_pszMsg = p;
        }

        /// <summary>
        /// Decodes the received body into the record; throws FormatException for a body that is
        /// not a run of tag=value~ fields.
        /// </summary>
        public unsafe void ElledorDecode()
        {
            if (m_pMsg->m_pszMsg == null || m_pMsg->m_nMsgBodyLen <= 0)
                return;
            WireCodec.DecodeBody((byte*)m_pMsg->m_pszMsg + m_pMsg->m_nStartOfMsgBody, m_pMsg->m_nMsgBodyLen, m_pMsg, m_tRecord);
            OnDecoded();
        }

        /// <summary>
        /// Moves what a wrapper keeps outside its record into the record before encoding.
        /// </summary>
        protected virtual void OnEncoding() { }

        /// <summary>
        /// Fills what a wrapper keeps outside its record after decoding.
        /// </summary>
        protected virtual void OnDecoded() { }
        #endregion
    }
}
