/*
 * Keeps a TCP socket that sends messages encoded as ASCII text and reads the incoming byte stream
 * on a background thread. The receive thread appends bytes to the shared buffer m_data and calls
 * ParseData after each read. ParseData splits out each complete message, decoding its header in
 * one of two encodings chosen by its first byte. Each decoded BaseMsg goes to the message delegate
 * on the WPF application dispatcher. Connect must succeed before anything is received, and
 * ElledorShutdown raises the shutdown flag before closing, so the ending receive loop does not
 * report a lost connection.
 */
using PelveDex;
using System;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows;
using System.Windows.Threading;

namespace ElledorSocketNet
{
    public class DataSocketNet : Socket
    {
        /// <summary>
        /// Smallest number of bytes asked for in one Receive; a larger m_nExpecting raises the
        /// request for that read.
        /// </summary>
        protected static int MAX_READ_SIZE = 1024;
        /// <summary>
        /// Size of m_data. One byte is always held back for the zero terminator that ElledorReceive
        /// writes after the received data.
        /// </summary>
        protected static int RECV_BUF_CAP = 1048576;
        protected const int ELLEDOR_MSG_HEADER_LEN = 16;
        /// <summary>
        /// Count of received bytes not yet consumed. Between ParseData calls these bytes sit at the
        /// front of m_data, and ElledorReceive appends new bytes at this offset.
        /// </summary>
        public int m_nBytes = 0;
        /// <summary>
        /// Bytes still missing from a message whose header was decoded but whose body is
        /// incomplete; 0 when no such message is pending.
        /// </summary>
        protected int m_nExpecting = 0;
        /// <summary>
        /// Set by ElledorShutdown on the caller's thread and read by the receive thread, which is
        /// why it is volatile.
        /// </summary>
        protected volatile bool m_bShuttingDown = false;           // for graceful shutdown
        public bool m_bConnected = false;
        public int m_nLocalPort;
        /// <summary>
        /// Connect sets this to the local port as well; SetSourceInfo stamps it on outgoing
        /// messages as their thread id.
        /// </summary>
        public int m_nThreadId;
        protected Action<string> m_delErrorHandler = null;
        protected Action<BaseMsg> m_delMsgHandler = null;
        public Thread m_thrReceive;

        protected char[] TILDE_SEP = { '~' };
        protected char[] EQ_SEP = { '=' };
        protected byte[] m_data = new byte[RECV_BUF_CAP];

        public DataSocketNet(
            AddressFamily addrFam,
            SocketType sockType,
            ProtocolType proType,
            Action<BaseMsg> delMsgHandler,
            Action<string> delErrorHandler)
            : base(addrFam, sockType, proType)
        {
            m_delMsgHandler = delMsgHandler;
            m_delErrorHandler = delErrorHandler;
        }

        void PrintError(string str)
        {
            Console.Write(str);
        }

        void PrintMsg(BaseMsg msg)
        {
            Console.Write(msg);
        }

        /// <summary>
        /// Encodes the message to a string and sends its ASCII bytes. A SocketException goes to the
        /// error handler on the calling thread instead of propagating, so the caller sees no
        /// exception.
        /// </summary>
        public void Send(BaseMsg msg)
        {
            string strBuf = "";
            msg.ElledorEncode(ref strBuf);
            byte[] buffer = System.Text.Encoding.ASCII.GetBytes(strBuf);
            try
            {

                this.Send(buffer, 0, buffer.Length, SocketFlags.None);
            }
            catch (SocketException se)
            {
                m_delErrorHandler("Error sending data:" + se.ToString());
            }
            
        }

        /// <summary>
        /// This overload takes an IPEndPoint, so calls that pass one bind here rather than to
        /// Socket.Connect(EndPoint).
        /// </summary>
        public void Connect(System.Net.IPEndPoint iep)
        {
            try
            {
                base.Connect(iep);

                m_bConnected = true;
                // After the connect the OS has given the socket a local port. That number serves
                // as both the port and the thread id in SetSourceInfo.
                m_nThreadId = m_nLocalPort = ((System.Net.IPEndPoint)(this.LocalEndPoint)).Port;

                // Starts only after a successful connect, so the receive thread never reads an
                // unconnected socket.
                StartReceiveLoop();
            }
            catch (SocketException)
            {
                // The error is reported synchronously on the UI thread and the exception is not
                // rethrown. m_bConnected stays false and no receive thread is started.
                System.Windows.Application.Current.Dispatcher.Invoke(DispatcherPriority.Loaded,
                    m_delErrorHandler, "DataSocket: Error connecting to Front End: " + iep.ToString());
            }
        }

        void StartReceiveLoop()
        {
            m_thrReceive = new Thread(ElledorReceive);

            m_thrReceive.Start();
        }

        protected void ElledorReceive()
        {
            while (!m_bShuttingDown)
            {
                // Asks for at least MAX_READ_SIZE bytes, or more when a body is pending, but never
                // past the buffer end less one byte. Example: with m_nBytes 16 and m_nExpecting
                // 4984, read is min(max(1024, 4984), 1048576 - 16 - 1) = 4984.
                int read = Math.Min(Math.Max(MAX_READ_SIZE, m_nExpecting), RECV_BUF_CAP - m_nBytes - 1);
                int receivedBytes = 0;
                try
                {
                    // Receive appends at offset m_nBytes. A return of 0 means the peer closed the
                    // connection, and any exception also ends the loop.
                    if ((receivedBytes = this.Receive(m_data, m_nBytes, read, SocketFlags.None)) <= 0)
                    {
                        Console.WriteLine("Error receiving data");
                        break;
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex);
                    break;
                }
                m_nBytes = m_nBytes + receivedBytes;
                // Writes a zero byte after the last received byte; the -1 in the read size leaves
                // room for it even when the buffer is full.
                m_data[m_nBytes] = 0;
                ParseData();
            }
            // The terminal closed the connection or the receive failed: the loop has ended, and
            // the error handler is told unless this side is shutting down.
            if (!m_bShuttingDown)
                Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal, m_delErrorHandler, "DataSocket: Connection to Front End lost");
        }

        /// <summary>
        /// Decodes as many whole messages as the buffer holds, starting at offset 0. A partial
        /// message, or what is left from a header it cannot decode on, is moved to the front, and
        /// the next read appends to it.
        /// </summary>
        protected void ParseData()
        {
            // Offset of the message being decoded; m_nBytes counts the bytes from here to the end
            // of the received data.
            int iIndex = 0;             //consumes the buf
            while (m_nBytes > 0)
            {
                string szHeader;        // Temp Variable
                BaseMsg baseMsg = new BaseMsg();
                // The first byte of each message picks its header encoding; any other byte stops
                // parsing.
                switch (m_data[iIndex])
                {
                    case MsgEncoding.ELLEDOR_MSG_TYPE_1:
                        // A type-1 header is a fixed 16 bytes. With fewer bytes, they are moved to
                        // the front (unless already there) and the next read completes the header.
                        if (m_nBytes < ELLEDOR_MSG_HEADER_LEN)
                        {
                            if (0 != iIndex)
                            {
                                for (int i = 0; i < m_nBytes; i++)
                                    m_data[i] = m_data[iIndex + i];
                            }
                            return;
                        }
                        else
                        {
                            szHeader = System.Text.Encoding.ASCII.GetString(m_data, iIndex, ELLEDOR_MSG_HEADER_LEN);
                            // Example: a header starting "1=120~2=5~" gives body length 120 and
                            // message type 5. The match is not anchored, so the pattern may sit
                            // anywhere in the 16 bytes.
                            Match m = Regex.Match(szHeader, @"1=([0-9]+)~2=([0-9]+)~");
                            if (!m.Success)
                            {
                                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, m_delErrorHandler, "Msg header decode error");
                                Array.Copy(m_data, iIndex, m_data, 0, m_nBytes);
                                return;
                            }
                            baseMsg.m_nMsgBodyLen = Int32.Parse(m.Groups[1].Value);
                            // A negative body length, or one over six digits, counts as a decode
                            // error.
                            if (baseMsg.m_nMsgBodyLen < 0 || baseMsg.m_nMsgBodyLen > 999999)
                            {
                                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, m_delErrorHandler, "Msg header decode error");
                                Array.Copy(m_data, iIndex, m_data, 0, m_nBytes);
                                return;
                            }
                            baseMsg.m_nMsgType =  (MsgTypesNet)Int32.Parse(m.Groups[2].Value);
                            baseMsg.m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_1;
                            // The total length is header plus body; for example, 120 + 16 = 136
                            // bytes.
                            baseMsg.m_nMsgLen = baseMsg.m_nMsgBodyLen + ELLEDOR_MSG_HEADER_LEN;
                            baseMsg.m_nStartOfMsgBody = ELLEDOR_MSG_HEADER_LEN;
                        }
                        break;
                    case MsgEncoding.ELLEDOR_MSG_TYPE_2:
                        // A nonzero result is handled like a short type-1 header: the bytes are
                        // kept at the front for the next read.
                        int error = baseMsg.ElledorDecodeHeader2(ref m_data, iIndex, m_nBytes);
                        if (0 != error)
                        {
                            if (0 != iIndex)
                            {
                                for (int i = 0; i < m_nBytes; i++)
                                    m_data[i] = m_data[iIndex + i];
                            }
                            return;
                        }
                        break;
                    default:
                        Console.WriteLine("  break: Invalid header value");
                        Array.Copy(m_data, iIndex, m_data, 0, m_nBytes);
                        return;
                }

                //Insufficent Data to complete message body
                if (m_nBytes < baseMsg.m_nMsgLen)
                {
                    // Example: a 136-byte message with 100 bytes received leaves m_nExpecting at
                    // 36. The next read still asks for 1024 bytes, because MAX_READ_SIZE is
                    // larger.
                    m_nExpecting = baseMsg.m_nMsgLen - m_nBytes;
                    if (0 != iIndex)
                        for (int i = 0; i < m_nBytes; i++)
                            m_data[i] = m_data[iIndex + i];
                    return;
                }
                else        // Could be OK or corrupt data 
                {
                    // we can decode this message 
                    m_nExpecting = 0;
                    // From here the whole message is in the buffer starting at iIndex, so its body
                    // can be decoded.
                    baseMsg.SetMsgStr(ref m_data, iIndex);

                    // Decoding for handling multiple message
                    if (baseMsg.m_nMsgBodyLen > 0)
                    {
                        switch (baseMsg.m_chEncoding)
                        {
                            case MsgEncoding.ELLEDOR_MSG_TYPE_1:
                                // A routing-info failure is reported, but the message is still
                                // consumed and passed to the message handler.
                                if (!baseMsg.ElledorDecodeRoutingInfo())
                                {
                                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, m_delErrorHandler, "Error decoding routing info");
                                    break;
                                }
                                break;
                            case MsgEncoding.ELLEDOR_MSG_TYPE_2:
                                baseMsg.ElledorDecodeBase2();
                                break;
                        }
                    }

                    // Consumes the message. If bytes remain, iIndex moves to the next message and
                    // the loop continues with it; otherwise the loop ends after dispatch.
                    m_nBytes -= baseMsg.m_nMsgLen;
                    if (m_nBytes < 0)
                    {
                        m_nBytes = 0;
                    }
                    else if (m_nBytes > 0)
                    {
                        iIndex += baseMsg.m_nMsgLen;
                    }
                    // Dispatcher.Invoke blocks the receive thread until the handler has run on the
                    // UI thread. Messages are therefore handled in arrival order, and the next one
                    // is not parsed before that.
                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, m_delMsgHandler, baseMsg);
                }
            }    
        }

        /// <summary>
        /// Stamps a fixed host name and the loopback address, with the local port as both source
        /// port and thread id.
        /// </summary>
        public void SetSourceInfo(BaseMsg msg)
        {
            msg.m_strSourceHostName = "StationUser";
            msg.m_strSourceIp = "127.0.0.1";
            msg.m_nSourcePort = m_nLocalPort;
            msg.m_nSourceThreadId = m_nThreadId;
        }

        public void ElledorShutdown(SocketShutdown ss)
        {
            // The flag is set first, so that when the shutdown ends the receive loop it exits
            // without reporting a lost connection.
            m_bShuttingDown = true;
            this.Shutdown(ss);
            m_thrReceive.Abort();
            this.Close();
        }
    }
}
