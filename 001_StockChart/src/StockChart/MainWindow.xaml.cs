/*
 * Keeps one symbol's daily bars in step with a trading terminal. ElledorDataFeed is built with the
 * configured port and this window as its client, and it answers through the IDataFeedClient
 * methods below. A new symbol, typed and confirmed with Enter or sent by a link message for this
 * window's group, drops the old subscription, empties the bars, asks for today's daily history and
 * subscribes to the new symbol. History replaces the bar list, and ticks then extend its last bar
 * or add a day. Stock info, the identify message and the delay flag are folded into the title.
 * Link group choices go out to the base, while a group set by the base is taken without being sent
 * back.
 */
using ModulusFE;
using ModulusFE.OMS.Interface;
using StockChart.ChartDataGrid;
using StockChart.Properties;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace StockChart
{
    /// <summary>
    /// The chart window: the terminal's data feed calls it back on the UI thread. It keeps the
    /// daily bars of one symbol, shown and edited in ChartDataGridWindow, and follows the symbol of
    /// its link group. Link group 0 is not linked.
    /// </summary>
    public partial class MainWindow : Window, IDataFeedClient
    {
        /// <summary>
        /// Created once in the constructor; Window_Closed shuts it down if it is still active.
        /// </summary>
        private ElledorDataFeed m_feed;
        /// <summary>
        /// An empty string means no symbol yet: the title leaves it out and HandleSettingChange
        /// asks for no history.
        /// </summary>
        private string m_strSymbol = "";
        /// <summary>
        /// 0 means unlinked: OnLinkInfo ignores symbol changes from the base while it is 0.
        /// </summary>
        private int m_nLinkGroup = 0;
        /// <summary>
        /// ChangeSymbol, OnHistoryData and the data grid dialog replace this list rather than clear
        /// it. It is empty until history arrives, so ticks before then are dropped.
        /// </summary>
        private List<BarData> m_listBars = new List<BarData>();
        /// <summary>
        /// Null until OnStockInfo runs; ChangeSymbol resets it so the title stops showing the old
        /// company's prices.
        /// </summary>
        private StockInfo m_stockInfo;
        /// <summary>
        /// False until the terminal's identify message arrives; while it is false the title ends in
        /// (not connected).
        /// </summary>
        private bool m_bIdentified = false;

        /// <summary>
        /// Only UpdateTitle reads it, so a new value shows at the next UpdateTitle call.
        /// </summary>
        public bool MktDelay { get; set; }

        public MainWindow()
        {
            InitializeComponent();
            // The choices 0 to 9 last until the base's ACCEPT_LINK_STATUS replaces them.
            _cmbLinkGroup.ItemsSource = Enumerable.Range(0, 10).ToList();
            _cmbLinkGroup.SelectedItem = m_nLinkGroup;
            m_feed = new ElledorDataFeed(Settings.Default.TerminalPort, this);
            // Before any callback the title reads "StockChart  (not connected)", plus "
            // (delayed)" if MktDelay is already set.
            UpdateTitle();
        }

        #region Symbol and link group

        /// <summary>
        /// Drops the old symbol's bars and quotes, then asks for the new one's history and quotes.
        /// </summary>
        void ChangeSymbol(string strSym)
        {
            // The old symbol is unsubscribed only if the feed reports it as subscribed.
            if (m_feed.IsSubscribed(m_strSymbol))
                m_feed.Unsubscribe(m_strSymbol);
            m_strSymbol = strSym;
            _txtSymbol.Text = strSym;
            // A new list rather than Clear, so a list handed out earlier (to the grid dialog)
            // keeps its rows; ticks are ignored until the history reply fills this one.
            m_listBars = new List<BarData>();
            m_stockInfo = null;
            RequestHistory();
            m_feed.Subscribe(m_strSymbol);
            UpdateTitle();
        }

        void RequestHistory()
        {
            // The start and end are both today, with daily compression and period 1; the reply
            // arrives in OnHistoryData.
            m_feed.RequestHistory(new HistoryRequest()
            {
                Symbol = m_strSymbol,
                StartDate = DateTime.Today,
                EndDate = DateTime.Today,
                TickCompression = TickCompressionEnum.Day,
                Period = 1,
                Ticket = new HistoryTicket()
            });
        }

        void SetLinkGroup(int nLinkGroup)
        {
            // The field is set before the combo, so CmbLinkGroup_SelectionChanged sees no change
            // and does not send the base's own group back to it.
            m_nLinkGroup = nLinkGroup;
            _cmbLinkGroup.SelectedItem = nLinkGroup;
        }

        private void TxtSymbol_KeyDown(object sender, KeyEventArgs e)
        {
            string strSym = _txtSymbol.Text.Trim();
            // Only Enter with a trimmed, non-blank symbol acts; other keys leave the typing alone.
            if (e.Key != Key.Enter || strSym == "")
                return;
            ChangeSymbol(strSym);
            // The window switches first, then the symbol is sent to its link group, group 0
            // included.
            m_feed.SendLinkSymbolChange(strSym, m_nLinkGroup);
        }

        private void CmbLinkGroup_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // A null selection, as while the item list is swapped, or the group already held is
            // not sent to the base.
            if (_cmbLinkGroup.SelectedItem == null || (int)_cmbLinkGroup.SelectedItem == m_nLinkGroup)
                return;
            m_nLinkGroup = (int)_cmbLinkGroup.SelectedItem;
            m_feed.SendLinkGroupToBase(m_nLinkGroup);
        }

        #endregion

        /// <summary>
        /// Shows the bars in the data grid window and keeps its possibly edited rows.
        /// </summary>
        private void BtnBars_Click(object sender, RoutedEventArgs e)
        {
            // The dialog is modal with this window as owner; the list it holds on return becomes
            // the bars, so rows edited there replace the chart data.
            ChartDataGridWindow dlg = new ChartDataGridWindow(m_listBars) { Owner = this };
            dlg.ShowDialog();
            m_listBars = dlg.ListBarData;
        }

        private void Window_Closed(object sender, EventArgs e)
        {
            // Shutdown runs only while the feed reports itself active.
            if (m_feed._bActive)
                m_feed.Shutdown();
        }

        /// <summary>
        /// Called by ElledorDataFeed when the terminal's settings change: the history is asked for again.
        /// </summary>
        public void HandleSettingChange()
        {
            if (m_strSymbol != "")
                RequestHistory();
        }

        #region IDataFeedClient

        public void UpdateTitle()
        {
            string strTitle = "StockChart";
            // Example with symbol MSFT, info and delay set: "StockChart - MSFT <company>  Last
            // 370.5  Prev close 369.8  (delayed)".
            if (m_strSymbol != "")
                strTitle += " - " + m_strSymbol;
            if (m_stockInfo != null)
                strTitle += " " + m_stockInfo.m_strCompanyName + "  Last " + m_stockInfo.m_fLastPrice + "  Prev close " + m_stockInfo.m_fPrevDayClose;
            if (MktDelay)
                strTitle += "  (delayed)";
            if (!m_bIdentified)
                strTitle += "  (not connected)";
            Title = strTitle;
        }

        public void OnIdentifyMsg()
        {
            m_bIdentified = true;
            UpdateTitle();
        }

        public void OnHistoryData(string symbol, List<BarData> bars, HistoryTicket ticket)
        {
            // The reply's list itself becomes the bars, and later ticks grow it.
            m_listBars = bars;
        }

        /// <summary>
        /// A tick of the symbol updates the last daily bar, or starts a new one on a later day.
        /// </summary>
        public void OnTickData(TickData tick)
        {
            // Ticks for another symbol, or before any bars exist, change nothing.
            if (tick.Symbol != m_strSymbol || m_listBars.Count == 0)
                return;
            BarData bar = m_listBars[m_listBars.Count - 1];
            // Only a later calendar day starts a bar. If the last bar is day D and a tick on day
            // D+1 comes at 10.5 with volume 200, the new bar is 10.5 for open, high, low and close
            // with volume 200. A tick on the same or an earlier day updates the last bar instead.
            if (tick.TradeDate.Date > bar.TradeDate.Date)
            {
                m_listBars.Add(new BarData()
                {
                    TradeDate = tick.TradeDate.Date,
                    OpenPrice = tick.Price,
                    HighPrice = tick.Price,
                    LowPrice = tick.Price,
                    ClosePrice = tick.Price,
                    Volume = tick.Volume
                });
                return;
            }
            // Same day, with high 10.5 and low 9.8: a tick at 10.6 with volume 50 sets close 10.6
            // and high 10.6, keeps low 9.8 and adds 50 to the volume.
            bar.ClosePrice = tick.Price;
            bar.HighPrice = Math.Max(bar.HighPrice, tick.Price);
            bar.LowPrice = Math.Min(bar.LowPrice, tick.Price);
            bar.Volume += tick.Volume;
        }

        public void OnStockInfo(StockInfo stockInfo)
        {
            m_stockInfo = stockInfo;
            UpdateTitle();
        }

        public void OnLinkInfo(LinkInfo linkInfo)
        {
            switch (linkInfo.m_action)
            {
                case LinkInfo.LinkActionEnum.SEND_LINK_SYM_CHANGE_REV_B:
                case LinkInfo.LinkActionEnum.BASE_STARTING:
                    // Only a linked window (group not 0) in the sender's group follows, and an
                    // empty symbol is ignored.
                    if (m_nLinkGroup != 0 && linkInfo.m_nGroup == m_nLinkGroup && !String.IsNullOrEmpty(linkInfo.m_strSym))
                        ChangeSymbol(linkInfo.m_strSym);
                    break;
                case LinkInfo.LinkActionEnum.SEND_LINK_GROUP_REV_B:
                    SetLinkGroup(linkInfo.m_nGroup);
                    break;
                case LinkInfo.LinkActionEnum.BASE_TERMINATING:
                    // The base going away unlinks the window, and the combo shows 0.
                    SetLinkGroup(0);
                    break;
                case LinkInfo.LinkActionEnum.ACCEPT_LINK_STATUS:
                    // The groups the base accepts become the group choices.
                    _cmbLinkGroup.ItemsSource = linkInfo.m_listLinkGroup;
                    // The current group is selected again, so the selection handler sees no change
                    // and sends nothing.
                    _cmbLinkGroup.SelectedItem = m_nLinkGroup;
                    break;
            }
        }

        /// <summary>
        /// Writes the symbol and link group to StockChart{num}.txt in the folder path ("" is the
        /// current folder).
        /// </summary>
        public void OnSaveWorkspace(string path, int num)
        {
            // An empty path skips CreateDirectory, and Path.Combine then names a file in the
            // current folder. Example: path "ws" and num 2 give ws\StockChart2.txt holding
            // "Symbol=MSFT" and "LinkGroup=3".
            try
            {
                if (path != "")
                    Directory.CreateDirectory(path);
                File.WriteAllLines(Path.Combine(path, "StockChart" + num + ".txt"),
                    new string[] { "Symbol=" + m_strSymbol, "LinkGroup=" + m_nLinkGroup });
            }
            catch (Exception ex)
            {
                // Any failure is printed to the console and not rethrown.
                Console.WriteLine(ex);
            }
        }

        public void OnMinimizeWindow()
        {
            WindowState = WindowState.Minimized;
        }

        public void OnRestoreWindow()
        {
            WindowState = WindowState.Normal;
        }

        public void OnClose()
        {
            // Close raises Closed, so Window_Closed shuts the feed down.
            Close();
        }

        #endregion
    }
}
