using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using PelveDex;
using Xunit;

namespace PelveDex.Tests
{
    /// <summary>
    /// The receiving side as StockChart's DataSocketNet has it: bytes arrive in reads, whole
    /// messages are framed off the front (encoding 1 by its ASCII header, encoding 2 through
    /// ElledorDecodeHeader2), kept with SetMsgStr and their routing info read.
    /// </summary>
    sealed class Receiver
    {
        byte[] m_data = new byte[1 << 20];
        int m_nBytes;
        public List<BaseMsg> m_listMsgs = new List<BaseMsg>();
        public List<bool> m_listRoutingOk = new List<bool>();

        public void Receive(byte[] rgChunk)
        {
            Array.Copy(rgChunk, 0, m_data, m_nBytes, rgChunk.Length);
            m_nBytes += rgChunk.Length;
            int iIndex = 0;
            while (m_nBytes > 0)
            {
                BaseMsg msg = new BaseMsg();
                if (m_data[iIndex] == MsgEncoding.ELLEDOR_MSG_TYPE_1)
                {
                    if (m_nBytes < 16)
                        break;
                    Match m = Regex.Match(Encoding.ASCII.GetString(m_data, iIndex, 16), @"1=([0-9]+)~2=([0-9]+)~");
                    Assert.True(m.Success);
                    msg.m_nMsgBodyLen = int.Parse(m.Groups[1].Value);
                    msg.m_nMsgType = (MsgTypesNet)int.Parse(m.Groups[2].Value);
                    msg.m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_1;
                    msg.m_nMsgLen = msg.m_nMsgBodyLen + 16;
                    msg.m_nStartOfMsgBody = 16;
                }
                else if (msg.ElledorDecodeHeader2(ref m_data, iIndex, m_nBytes) != 0)
                    break;
                if (m_nBytes < msg.m_nMsgLen)
                    break;
                msg.SetMsgStr(ref m_data, iIndex);
                if (msg.m_chEncoding == MsgEncoding.ELLEDOR_MSG_TYPE_1)
                    m_listRoutingOk.Add(msg.ElledorDecodeRoutingInfo());
                else
                    msg.ElledorDecodeBase2();
                m_nBytes -= msg.m_nMsgLen;
                iIndex += msg.m_nMsgLen;
                m_listMsgs.Add(msg);
            }
            Array.Copy(m_data, iIndex, m_data, 0, m_nBytes);
        }
    }

    static class Wire
    {
        /// <summary>
        /// DataSocketNet.SetSourceInfo's values.
        /// </summary>
        public static T Routed<T>(T msg) where T : BaseMsg
        {
            msg.m_strSourceHostName = "StationUser";
            msg.m_strSourceIp = "127.0.0.1";
            msg.m_nSourcePort = 50123;
            msg.m_nSourceThreadId = 50123;
            return msg;
        }

        public static string Encode(BaseMsg msg)
        {
            string str = "";
            msg.ElledorEncode(ref str);
            return str;
        }

        /// <summary>
        /// Sends the text in two reads and returns the one message framed from them.
        /// </summary>
        public static BaseMsg Receive(string strWire)
        {
            byte[] rg = Encoding.ASCII.GetBytes(strWire);
            Receiver rcv = new Receiver();
            rcv.Receive(rg[..(rg.Length / 2)]);
            Assert.Empty(rcv.m_listMsgs);
            rcv.Receive(rg[(rg.Length / 2)..]);
            Assert.Single(rcv.m_listMsgs);
            Assert.All(rcv.m_listRoutingOk, Assert.True);
            return rcv.m_listMsgs[0];
        }

        /// <summary>
        /// Encodes, receives in two reads and checks the routing info came through.
        /// </summary>
        public static BaseMsg RoundTrip(BaseMsg msg)
        {
            BaseMsg rcvd = Receive(Encode(msg));
            Assert.Equal(msg.m_nMsgType, rcvd.m_nMsgType);
            Assert.Equal(msg.m_strSourceHostName, rcvd.m_strSourceHostName);
            Assert.Equal(msg.m_strSourceIp, rcvd.m_strSourceIp);
            Assert.Equal(msg.m_nSourcePort, rcvd.m_nSourcePort);
            Assert.Equal(msg.m_nSourceThreadId, rcvd.m_nSourceThreadId);
            return rcvd;
        }

        /// <summary>
        /// An encoding-1 message as the terminal sends it.
        /// </summary>
        public static string Frame(MsgTypesNet nType, string strBody)
        {
            return "1=" + strBody.Length.ToString("D6") + "~2=" + ((int)nType).ToString("D4") + "~" + strBody;
        }

        public const string ROUTING = "3=Terminal~4=127.0.0.1~5=7000~6=42~";
    }
}
