/*
 * Connects to a server on a loopback port through DataSocketNet, identifies itself, and turns
 * application requests into outgoing messages: history, quote subscriptions, link groups and
 * window commands. Incoming messages reach HandleMessage on the UI dispatcher thread, since
 * DataSocketNet invokes its delegate there. HandleMessage routes them by type to handlers that
 * decode them and call IDataFeedClient. State shared across calls includes the set of subscribed
 * symbols, the latest station config used for entitlement checks, and the date carried from one
 * chart item to the next so that time-only items can be dated.
 */
using ModulusFE;
using ModulusFE.OMS.Interface;
using PelveDex;
using ElledorSocketNet;
using System;
using System.Net;
using System.Net.Sockets;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows;

namespace StockChart
{
    class ElledorDataFeed
    {
        /// <summary>
        /// Action codes carried in GeneralMsg.m_nAction; the same constants are used for outgoing
        /// requests and for matching incoming messages.
        /// </summary>
        const int GM_CLOSE = 1;
        const int GM_WORKSPACE_CLOSE = 8;
        const int GM_MINIMIZE_ALL = 11;
        const int GM_RESTORE_ALL = 12;
        const int GM_BASE_STARTING = 19;
        const int GM_BASE_TERMINATING = 20;
        const int GM_LINK_SYM_CHANGE = 21;
        const int GM_LINK_GROUP = 22;
        const int GM_ACCEPT_LINK_STATUS = 23;
        const int GM_SEND_WORKSPACE = 28;
        const int GM_ACCESS_STATUS = 71;
        const int GM_SETTING_CHANGE = 82;
        const int GM_MKT_DELAY = 90015;
        const int PROCESS_TYPE_MESSAGE_PROCESSING = 154;

        /// <summary>
        /// Port and ThreadID return the same number, because DataSocketNet.Connect sets both fields
        /// to the local port.
        /// </summary>
        public int Port { get { return _socket.m_nLocalPort; } }
        public int ThreadID { get { return _socket.m_nThreadId; } }
        /// <summary>
        /// Earliest bar time from the most recent chart reply. After a reply with no items it is
        /// one day ahead of that reply's arrival.
        /// </summary>
        public DateTime OldestDate { get { return _dateOldest; } }

        private DataSocketNet _socket = null;
        private string _strLastChartItemDate;
        /// <summary>
        /// Time of the last chart item sent with a full date. Items of other lengths reuse it.
        /// </summary>
        private DateTime _dateLastChartItem;
        private DateTime _dateLeftmostFullDay;
        private DateTime _dateOldest;
        private string _strFirstId;
        int m_nFirstRecordId;
        private IDataFeedClient _client;
        /// <summary>
        /// Set only by a STATION_CONFIG_MSG; IsEntitled reads it, so chart and quote replies that
        /// arrive before the config message are entitled to nothing but code 127.
        /// </summary>
        StationConfigMsg _stationConfig;                    // the one and only instance
        /// <summary>
        /// Cleared when a close or workspace-close message shuts the socket down.
        /// </summary>
        public bool _bActive = true;                         // is the station still running?
        /// <summary>
        /// Symbols with an active quote subscription; it blocks duplicate subscribes and
        /// unsubscribes of unknown symbols.
        /// </summary>
        List<String> _listSubscribedSymbols = new List<string>();
        /// <summary>
        /// Fixed display name returned by Name.
        /// </summary>
        string m_strName = "Sterling Trader Pro";

        public ElledorDataFeed(int nServerPort, IDataFeedClient client)
        {
            _client = client;
            InitSockets(nServerPort);
        }

        public string Name
        {
            get
            {
                return m_strName;
            }
        }
        public void RequestHistory(HistoryRequest historyRequest)
        {
            // A request without a symbol sends nothing.
            if (historyRequest.Symbol == null)
                return;
            ChartRqstMsg msg = new ChartRqstMsg();
            msg.m_strSym = historyRequest.Symbol;
            msg.m_chExch = (sbyte)'*';
            msg.m_nRqstFields = 1;
            // Start and end become full timestamps at the very start and the very end of their
            // days.
            msg.m_strStartTime = historyRequest.StartDate.ToString("yyyyMMdd000000");
            msg.m_strEndTime = historyRequest.EndDate.ToString("yyyyMMdd235959");
            msg.m_nRecordId = historyRequest.Ticket.RecordId;
            msg.m_strId = historyRequest.Ticket.Id;

            msg.m_nInterval = historyRequest.Period;
            msg.m_nDuration = -1;

            switch (historyRequest.TickCompression)
            {
                case TickCompressionEnum.Minute:
                    msg.m_nGranularity = 3;
                    break;
                case TickCompressionEnum.Hour:
                    msg.m_nGranularity = 3;
                    // An hour request is sent as minute granularity with the interval scaled up;
                    // for example, Period 2 becomes interval 120.
                    msg.m_nInterval = 60 * historyRequest.Period;
                    break;
                case TickCompressionEnum.Day:
                    msg.m_nGranularity = 5;
                    // A day request sends the start timestamp as its end as well.
                    msg.m_strEndTime = msg.m_strStartTime;
                    break;
                case TickCompressionEnum.Month:
                    msg.m_nGranularity = 6;
                    break;
                case TickCompressionEnum.Year:
                    msg.m_nGranularity = 7;
                    break;
                default:
                    msg.m_nGranularity = 0;
                    break;
            }
            // Asks for at least 402 items; for example, BarCount 100 sends 402, and BarCount 500
            // sends 500.
            msg.m_nMinItems = Math.Max(historyRequest.BarCount, 402);
            msg.m_chRqstType = (sbyte)'<';
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        public void SendLinkGroupToBase(int nLinkGroup)
        {
            GeneralMsg msg = new GeneralMsg();
            msg.m_nAction = GM_LINK_GROUP;
            // The group is sent as its decimal text, e.g. 3 becomes "3".
            msg.m_strValue = "" + nLinkGroup;
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        public void SendLinkInfoToBase(LinkInfo li)
        {
            GeneralMsg msg = new GeneralMsg();
            switch (li.m_action)
            {
                case LinkInfo.LinkActionEnum.SEND_LINK_SYM_CHANGE_REV_B:
                    msg.m_nAction = GM_LINK_SYM_CHANGE;
                    // Same layout as SendLinkSymbolChange: symbol, a blank middle field, then the
                    // group.
                    msg.m_strValue = li.m_strSym + ", ," + li.m_nGroup;
                    break;
                case LinkInfo.LinkActionEnum.BASE_STARTING:
                    msg.m_nAction = GM_BASE_STARTING;
                    msg.m_strValue = li.m_strSym;
                    break;
                case LinkInfo.LinkActionEnum.BASE_TERMINATING:
                    msg.m_nAction = GM_BASE_TERMINATING;
                    // Terminating and accept-status messages go out with no value. An action not
                    // listed here is sent with the default action of a new GeneralMsg.
                    break;
                case LinkInfo.LinkActionEnum.SEND_LINK_GROUP_REV_B:
                    msg.m_nAction = GM_LINK_GROUP;
                    msg.m_strValue = "" + li.m_nGroup;
                    break;
                case LinkInfo.LinkActionEnum.ACCEPT_LINK_STATUS:
                    msg.m_nAction = GM_ACCEPT_LINK_STATUS;
                    break;
            }
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        public void SendLinkSymbolChange(string strSym, int nLinkGroup)
        {
            GeneralMsg msg = new GeneralMsg();
            msg.m_nAction = GM_LINK_SYM_CHANGE;
            // Example: "IBM" in group 2 gives "IBM, ,2". The incoming GM_LINK_SYM_CHANGE pattern
            // reads this as symbol "IBM", a blank second symbol and group 2.
            msg.m_strValue = strSym + ", ," + nLinkGroup;
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        public void SendRestoreAll()
        {
            GeneralMsg msg = new GeneralMsg();
            msg.m_nAction = GM_RESTORE_ALL;
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        public void SendMinimizeAll()
        {
            GeneralMsg msg = new GeneralMsg();
            msg.m_nAction = GM_MINIMIZE_ALL;
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
        }

        #region Quote and TimeSales
        public void Subscribe(String strSym)
        {
            // A repeat subscribe sends nothing. The symbol is recorded only after the request is
            // sent, and without a socket it is not recorded at all.
            if (_listSubscribedSymbols.Contains(strSym))
            {
                Console.WriteLine("{0} is already subscribed!", strSym);
                return;
            }
            if (null == _socket)
                return;

            QuoteRqstMsg msg = new QuoteRqstMsg();
            msg.m_nLevel = 1;
            msg.m_nRqstId = -999;
            msg.m_bRegistering = true;
            msg.m_bSnapQuote = true;
            msg.m_chTimeSalesType = (sbyte)'N';
            msg.m_chMarket = (sbyte)'*';
            msg.m_nFundamentalData = 1;
            msg.AddSym(strSym, "*");                   // the second parameter is the exchange
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
            _listSubscribedSymbols.Add(strSym);
        }

        public void Unsubscribe(String symbol)
        {
            if (!_listSubscribedSymbols.Contains(symbol))
            {
                Console.WriteLine("{0} is not subscribed!", symbol);
                return;
            }
            if (null == _socket)
                return;

            QuoteRqstMsg msg = new QuoteRqstMsg();
            msg.m_nLevel = 1;
            msg.m_nRqstId = -999;
            // The same request as Subscribe, but with registering and snap-quote off, which ends
            // the subscription.
            msg.m_bRegistering = false;
            msg.m_bSnapQuote = false;
            msg.m_chTimeSalesType = (sbyte)'N';
            msg.m_chMarket = (sbyte)'*';
            msg.m_nFundamentalData = 1;
            msg.AddSym(symbol, "*");                   // the second parameter is the exchange
            _socket.SetSourceInfo(msg);
            _socket.Send(msg);
            _listSubscribedSymbols.Remove(symbol);
        }

        public void UnsubscribeAll()
        {
            if (null == _socket)
                return;

            // Sends one unsubscribe per symbol and clears the list only afterwards, since changing
            // the list inside the foreach would throw.
            foreach (String symbol in _listSubscribedSymbols)
            {
                QuoteRqstMsg msg = new QuoteRqstMsg();
                msg.m_nLevel = 1;
                msg.m_nRqstId = -999;
                msg.m_bRegistering = false;
                msg.m_bSnapQuote = false;
                msg.m_chTimeSalesType = (sbyte)'N';
                msg.m_chMarket = (sbyte)'*';
                msg.m_nFundamentalData = 1;
                msg.AddSym(symbol, "*");                   // the second parameter is the exchange
                _socket.SetSourceInfo(msg);
                _socket.Send(msg);
            }
            _listSubscribedSymbols.Clear();
        }

        public bool IsSubscribed(string sym)
        {
            return _listSubscribedSymbols.Contains(sym);
        }
        #endregion

        void Stop()
        {
            // Does nothing unless DataSocketNet.Connect succeeded; Connected then confirms the
            // socket is still connected.
            if (null == _socket || !_socket.m_bConnected)
                return;

            if (_socket.Connected)
            {
                try
                {
                    // The access-status message goes out, then the logout, and only then is the
                    // socket shut down, so both are written before the connection closes.
                    GeneralMsg msg = new GeneralMsg();
                    msg.m_nAction = GM_ACCESS_STATUS;
                    msg.m_strValue = "Access Open";
                    _socket.Send(msg);

                    LogoutMsg outMsg = new LogoutMsg();
                    _socket.Send(outMsg);
                    _socket.ElledorShutdown(SocketShutdown.Both);
                }
                catch (SocketException se)
                {
                    System.Console.WriteLine(se);
                }
            }
        }

        public void Shutdown()
        {
            Stop();
        }

        void InitSockets(int nServerPort)
        {
            // Initialize socket
            IPEndPoint ipEnd = new IPEndPoint(IPAddress.Parse("127.0.0.1"), nServerPort);

            // The delegates run on the UI thread through DataSocketNet, so the handlers below may
            // touch client and window state.
            _socket = new DataSocketNet(
                AddressFamily.InterNetwork,
                SocketType.Stream,
                ProtocolType.Tcp,
                (msg) => HandleMessage(msg),
                (strErr) => HandleError(strErr));

            try
            {
                _socket.Connect(ipEnd);

                IdentifyMsg msg = new IdentifyMsg();
                msg.m_strPid = "StationUser";
                msg.m_nProcessType = PROCESS_TYPE_MESSAGE_PROCESSING;
                _socket.SetSourceInfo(msg);
                // Set after SetSourceInfo; it carries the same local-port number, as an unsigned
                // value.
                msg.m_dwThreadId = (uint)_socket.m_nThreadId;
                _socket.Send(msg);
            }
            catch (SocketException se)
            {
                Console.WriteLine("Error Connecting: " + se.ToString());
            }
        }

        void HandleMessage(BaseMsg msg)
        {
            // Message types not listed here are dropped.
            switch (msg.m_nMsgType)
            {
                case MsgTypesNet.typeIdentifyMsg:
                    _client.OnIdentifyMsg();
                    break;
                case MsgTypesNet.typeStationConfigMsg:
                    HandleStationConfigMsg(msg);
                    break;
                case MsgTypesNet.typeChartRplyMsg:
                    HandleChartRplyMsg(msg);
                    break;
                case MsgTypesNet.typeQuoteMsg:
                    HandleQuoteMsg(msg);
                    break;
                case MsgTypesNet.typeQuoteRplyMsg:
                    HandleQuoteRplyMsg(msg);
                    break;
                case MsgTypesNet.typeGeneralMsg:
                    HandleGeneralMsg(msg);
                    break;
            }
        }

        void HandleError(string strErr)
        {
            Console.WriteLine(strErr);
        }

        void HandleChartRplyMsg(BaseMsg msg)
        {
            ChartRplyMsg crmsg = new ChartRplyMsg(ref msg);
            crmsg.ElledorDecode();
            // A reply whose entitlement fails is dropped, and no history callback is made.
            if (!IsEntitled(crmsg.m_nEntitlement))
                return;
            int nChartItemCount = crmsg.GetChartItemCount();
            ChartItem ci = crmsg.GetFirstChartItem();
            List<BarData> bars = new List<BarData>();
            // Starts one day in the future, so the first item's time always replaces it.
            _dateOldest = DateTime.Now.AddDays(1);     // reset to later
            DateTime dt;
            HistoryTicket ticket = new HistoryTicket();
            string sym = "";
            try
            {
                // Stops at the item count or at the first null item, whichever comes first.
                for (int i = 0; null != ci && i < nChartItemCount; ++i)
                {
                    // The ticket keeps the last positive record id and the last non-empty id seen
                    // among the items.
                    if (ci.m_nRecordId > 0)
                    {
                        ticket.RecordId = ci.m_nRecordId;
                    }

                    if (!String.IsNullOrEmpty(ci.m_strId))
                    {
                        ticket.Id = ci.m_strId;
                    }

                    dt = ChartItemTimeToDateTime(ci.m_strTime);
                    if (dt < _dateOldest) _dateOldest = dt;
                    if (sym == "")
                    {
                        // Keeps the part before '@'; for example, "IBM@X" gives "IBM". It stays
                        // empty when there are no items.
                        sym = crmsg.m_strSym.Split('@')[0];
                    }
                    bars.Add(new BarData()
                    {
                        OpenPrice = ci.m_fInPrice,
                        ClosePrice = ci.m_fOutPrice,
                        HighPrice = ci.m_fHighPrice,
                        LowPrice = ci.m_fLowPrice,
                        Volume = ci.m_nVolume,
                        TradeDate = dt
                    });
                    ci = crmsg.GetNextChartItem();
                }
            }
            catch(Exception ex)
            {
                // An exception ends the loop, but the bars built so far are still delivered below.
                Console.WriteLine(ex.ToString());
            }

            _client.OnHistoryData(sym, bars, ticket);
        }

        void HandleGeneralMsg(BaseMsg msg)
        {
            GeneralMsg gmsg = new GeneralMsg(ref msg);
            gmsg.ElledorDecode();
            switch (gmsg.m_nAction)
            {
                case GM_BASE_STARTING:
                    {
                        // The value is "group,sym1,sym2". Example: "2,IBM.O,IBM " gives group 2,
                        // and since sym1 contains ".O", sym2 is used and trimmed to "IBM".
                        Match m = Regex.Match(gmsg.m_strValue, @"([0-9]+),([^,]*),([^,]*)");
                        if (!m.Success) break;
                        int linkGroup = Int32.Parse(m.Groups[1].Value);
                        String strSym1 = m.Groups[2].Value;
                        String strSym2 = m.Groups[3].Value;
                        if (strSym1.Contains(".O")) strSym1 = strSym2;
                        strSym1 = strSym1.Trim();
                        var li = new LinkInfo()
                        {
                            m_action = LinkInfo.LinkActionEnum.BASE_STARTING,
                            m_strSym = strSym1,
                            m_nGroup = linkGroup
                        };
                        _client.OnLinkInfo(li);
                    }
                    break;

                case GM_BASE_TERMINATING:
                    {
                        LinkInfo li = new LinkInfo()
                            {
                                m_action = LinkInfo.LinkActionEnum.BASE_TERMINATING,
                            };
                        _client.OnLinkInfo(li);
                    }
                    break;

                case GM_LINK_GROUP:
                    {
                        LinkInfo li = new LinkInfo()
                        {
                            m_action = LinkInfo.LinkActionEnum.SEND_LINK_GROUP_REV_B,
                            m_nGroup = Int32.Parse(gmsg.m_strValue)
                        };
                        _client.OnLinkInfo(li);
                    }
                    break;

                case GM_ACCEPT_LINK_STATUS:
                    {
                        LinkInfo li = new LinkInfo()
                        {
                            m_action = LinkInfo.LinkActionEnum.ACCEPT_LINK_STATUS
                        };
                        // Groups are separated by spaces; empty pieces are skipped and repeats
                        // dropped. For example, "1  3 1" gives [1, 3].
                        string[] rgStr = gmsg.m_strValue.Split(' ');
                        li.m_listLinkGroup.Clear();
                        foreach (string s in rgStr)
                        {
                            if (!String.IsNullOrEmpty(s))
                            {
                                int nGroup = Int32.Parse(s);
                                if (!li.m_listLinkGroup.Contains(nGroup))
                                    li.m_listLinkGroup.Add(nGroup);
                            }
                        }
                        _client.OnLinkInfo(li);
                    }
                    break;

                case GM_LINK_SYM_CHANGE:
                    {
                        // The value is "sym1,sym2,group", and sym2 is used only when sym1 contains
                        // ".O".
                        Match m = Regex.Match(gmsg.m_strValue, @"([^,]*),([^,]*),([0-9]+)");
                        if (!m.Success) break;
                        String strSym1 = m.Groups[1].Value;
                        String strSym2 = m.Groups[2].Value;
                        int linkGroup = Int32.Parse(m.Groups[3].Value);
                        String symString = (!strSym1.Contains(".O")) ? strSym1 : strSym2;
                        symString = symString.Trim();
                        String strSym = "";
                        String strExch = "";
                        GetSymAndExch(symString, ref strSym, ref strExch);
                        // The exchange that GetSymAndExch split off is replaced by "*", so only
                        // the symbol part is used. For example, "IBM.N" yields symbol "IBM" and
                        // exchange "*".
                        strExch = "*";
                        var li = new LinkInfo()
                        {
                            m_action = LinkInfo.LinkActionEnum.SEND_LINK_SYM_CHANGE_REV_B,
                            m_strSym = strSym,
                            m_strExch = strExch,
                            m_nGroup = linkGroup
                        };
                        _client.OnLinkInfo(li);
                    }
                    break;

                case GM_SEND_WORKSPACE:
                    {
                        int fileIndex = gmsg.m_strValue.IndexOf('/');
                        string path = "";
                        int num = 0;

                        // A value "path/num" is split at '/'. Without a '/' the client gets an
                        // empty path and 0.
                        if (fileIndex != -1)
                        {
                            string[] rgStr = gmsg.m_strValue.Split('/');
                            path = rgStr[0];
                            num = Int32.Parse(rgStr[1]);
                        }
                        _client.OnSaveWorkspace(path, num);

                        // The received message is stamped and sent back after the client has
                        // saved.
                        _socket.SetSourceInfo(gmsg);
                        _socket.Send(gmsg);
                    }
                    break;
                case GM_MINIMIZE_ALL:
                    _client.OnMinimizeWindow();
                    break;
                case GM_RESTORE_ALL:
                    _client.OnRestoreWindow();
                    break;
                case GM_WORKSPACE_CLOSE:
                    // The value must be a number. The workspace is saved before the socket is shut
                    // down and the client is told to close.
                    int num2 = Int32.Parse(gmsg.m_strValue);
                    _client.OnSaveWorkspace("workspace", num2);
                    _socket.ElledorShutdown(SocketShutdown.Both);
                    this._bActive = false;
                    _client.OnClose();
                    break;
                case GM_CLOSE:
                    _socket.ElledorShutdown(SocketShutdown.Both);
                    this._bActive = false;
                    _client.OnClose();
                    break;
                case GM_MKT_DELAY:
                    _client.MktDelay = true;
                    _client.UpdateTitle();
                    break;
                case GM_SETTING_CHANGE:
                    {
                        // Runs on the UI thread, since messages arrive through the dispatcher, so
                        // the main window can be used directly.
                        var mainWindow = (MainWindow)Application.Current.MainWindow;
                        mainWindow.HandleSettingChange();
                    }
                    break;
            }
        }

        /// <summary>
        /// With no split, the symbol is returned unchanged, the exchange is "*", and the result is
        /// false.
        /// </summary>
        bool GetSymAndExch(String strString, ref String strSym, ref String strExch)
        {
            strSym = strString;                      // don't insert Exch if none exists
            strExch = "*";
            int dotIndex = strString.LastIndexOf('.');
            int len = strString.Length;
            // A single character after the last dot is an exchange; for example, "MSFT.Q" gives
            // "MSFT" and "Q". A leading dot or a leading '=' prevents the split, and an empty
            // string gives dotIndex -1 and no split.
            if (dotIndex > 0 && (len - dotIndex == 2)        // tag ends with .X 
                    && strSym[0] != '=')                     // don't split option symbol
            {
                strSym = strString.Substring(0, dotIndex);
                strExch = "" + strString[dotIndex + 1];
                return true;
            }
            else if (IsInternationalSym(strSym)                    // tag ends with .XXX-
                    && (len > 5 && strSym[len - 5] == '.'))
            {
                // Keeps the text before the five-character tail and adds its last three
                // characters, with the exchange taken from the character after the '.', e.g.
                // "AAPL.X.DE" gives "AAPL.DE" and "X".
                strSym = strString.Substring(0, len - 5) + strString.Substring(len - 3);
                strExch = "" + strString[len - 4];
                return true;
            }
            return false;
        }

        bool IsInternationalSym(String strSym)
        {
            int len = strSym.Length;
            // True when the text ends in a dot and two uppercase letters; for example, "ABC.DE"
            // matches, while "ABC.de" and "AB" do not.
            return ((len > 3) && strSym[len - 3] == '.'
                    && char.IsUpper(strSym[len - 2])
                    && char.IsUpper(strSym[len - 1]));
        }

        bool IsEntitled(int nEntitlement)
        {
            if (nEntitlement == (int)QuoteEntitlements.qeAll)
                return true;
            // Without a config, with a negative code, or with a code whose word lies past the
            // array end, anything other than the all-entitlements code fails.
            if (_stationConfig == null || nEntitlement < 0 || nEntitlement / 32 >= _stationConfig.m_QuoteEntitlements.Length)
                return false;
            bool bVendor = (nEntitlement == 50 && (_stationConfig.m_QuoteEntitlements[0] & (1 << 27)) != 0);
            // The code picks word code/32 and bit code%32; for example, 40 tests bit 8 of word 1.
            // Code 50 also passes when bit 27 of word 0 is set.
            return (nEntitlement == (int)QuoteEntitlements.qeAll || ((_stationConfig.m_QuoteEntitlements[nEntitlement / 32] & (1 << (nEntitlement % 32))) != 0) || bVendor);
        }

        DateTime ChartItemTimeToDateTime(string strTime)
        {
            // Any length not handled below returns the time of the last item that had a full date.
            DateTime dt = _dateLastChartItem;
            int len = strTime.Length;
            switch (len)
            {
                case 14:
                    // The seconds are dropped and the 12-character date-and-minute prefix is kept
                    // for later items.
                    _strLastChartItemDate = strTime.Substring(0, 12);
                    _dateLastChartItem = DateTime.ParseExact(_strLastChartItemDate, "yyyyMMddHHmm", null);
                    dt = _dateLeftmostFullDay = _dateLastChartItem;
                    break;
                case 12:
                    _strLastChartItemDate = strTime;
                    dt = _dateLastChartItem = DateTime.ParseExact(strTime, "yyyyMMddHHmm", null);
                    _dateLeftmostFullDay = _dateLastChartItem;
                    break;
                case 4:
                    if (!String.IsNullOrEmpty(_strLastChartItemDate) && 12 == _strLastChartItemDate.Length)
                    {
                        // A four-character time is joined to the date of the last full timestamp.
                        // The result is again 12 characters long, so a run of time-only items all
                        // reuse that date.
                        _strLastChartItemDate = _strLastChartItemDate.Substring(0, 8);
                        _strLastChartItemDate += strTime;
                    }
                    else
                    {
                        _strLastChartItemDate = "00000000";       // in case $$ is requested without a date specified
                        _strLastChartItemDate += strTime;
                    }

                    dt = DateTime.ParseExact(_strLastChartItemDate, "yyyyMMddHHmm", null);
                    break;
                case 13:
                    break;
                default:
                    break;
            }
            return dt;
        }

        void HandleQuoteRplyMsg(BaseMsg msg)
        {
            QuoteRplyMsg qrmsg = new QuoteRplyMsg(ref msg);
            try
            {
                qrmsg.ElledorDecode();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
            // This runs even if decoding threw; a null first item ends the handler without a
            // callback.
            QuoteItem qi = qrmsg.GetFirstQuoteItem();
            if (qi.IsNull())
                return;

            StockInfo stockInfo = new StockInfo()
            {
                m_strCompanyName = qi.m_strCompanyName,
                m_fLastPrice = qi.m_fLastPrice,
                m_nPriceDisplay = qi.m_nPriceDisplay,
                m_fPrevDayClose = qi.m_fClosePrice,
                m_nAvgVolume = qi.m_nAvgVolume,
                m_strSym = qi.m_strSym
            };

            _client.OnStockInfo(stockInfo);
        }

        void HandleQuoteMsg(BaseMsg msg)
        {
            QuoteMsg qmsg = new QuoteMsg(ref msg);
            try
            {
                qmsg.ElledorDecode();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }

            if (!IsEntitled(qmsg.m_nEntitlement))
                return;

            // Auction-flagged quotes, quotes without an update time, and quotes without a valid
            // last or pre/post last price produce no tick.
            if (!qmsg.m_bitFlags_m_bBovespaAuction)
            {
                if (!String.IsNullOrEmpty(qmsg.m_strUpdateTime))
                {
                    if (qmsg.m_bitValidFields_m_bLastPrice || qmsg.m_bitValidFields_m_bPrePostLastPrice)
                    {
                        DateTime dtNow = DateTime.Today;
                        // The update time is read as HHmmss on today's date; for example, "093015"
                        // gives 09:30:15 today.
                        DateTime quoteTime = new DateTime(dtNow.Year, dtNow.Month, dtNow.Day, Int32.Parse(qmsg.m_strUpdateTime.Substring(0, 2)), Int32.Parse(qmsg.m_strUpdateTime.Substring(2, 2)), Int32.Parse(qmsg.m_strUpdateTime.Substring(4, 2)));
                        var tick = new TickData();
                        tick.Price = qmsg.m_fLastPrice;
                        tick.Symbol = qmsg.m_strSym.Split('@')[0];
                        tick.TradeDate = quoteTime;

                        // Uses the last size when it is not negative, otherwise the pre/post size;
                        // if both are negative the tick keeps its default volume.
                        if (qmsg.m_nLastSize > -1)
                        {
                            tick.Volume = qmsg.m_nLastSize;
                        }
                        else if(qmsg.m_nPrePostLastSize > -1)
                        {
                            tick.Volume = qmsg.m_nPrePostLastSize;
                        }

                        _client.OnTickData(tick);
                    }
                }
            }
        }

        void HandleStationConfigMsg(BaseMsg msg)
        {
            _stationConfig = null;
            // A newer config replaces the old one. If decoding throws, the partly decoded object
            // stays in place and IsEntitled uses it.
            _stationConfig = new StationConfigMsg(ref msg);
            try
            {
                _stationConfig.ElledorDecode();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }
    }
}
