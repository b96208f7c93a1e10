// Stand-in for the chart library's ModulusFE.OMS.Interface (outside code that no registry serves):
// the data feed's client interface and the plain data types StockChart passes through it,
// with only the members StockChart calls.
using System;
using System.Collections.Generic;

namespace ModulusFE.OMS.Interface
{
    /// <summary>
    /// The window a data feed serves; the feed calls it on the UI thread.
    /// </summary>
    public interface IDataFeedClient
    {
        bool MktDelay { get; set; }
        void UpdateTitle();
        void OnIdentifyMsg();
        void OnHistoryData(string symbol, List<BarData> bars, HistoryTicket ticket);
        void OnTickData(TickData tick);
        void OnStockInfo(StockInfo stockInfo);
        void OnLinkInfo(LinkInfo linkInfo);
        void OnSaveWorkspace(string path, int num);
        void OnMinimizeWindow();
        void OnRestoreWindow();
        void OnClose();
    }

    public class BarData
    {
        public DateTime TradeDate { get; set; }
        public double OpenPrice { get; set; }
        public double HighPrice { get; set; }
        public double LowPrice { get; set; }
        public double ClosePrice { get; set; }
        public long Volume { get; set; }
    }

    public class TickData
    {
        public string Symbol { get; set; }
        public DateTime TradeDate { get; set; }
        public double Price { get; set; }
        public long Volume { get; set; }
    }

    /// <summary>
    /// Where a history request continues from: the last record id and id a reply carried.
    /// </summary>
    public class HistoryTicket
    {
        public int RecordId { get; set; }
        public string Id { get; set; }
    }

    public class HistoryRequest
    {
        public string Symbol { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public TickCompressionEnum TickCompression { get; set; }
        public int Period { get; set; }
        public int BarCount { get; set; }
        public HistoryTicket Ticket { get; set; }
    }

    public class StockInfo
    {
        public string m_strSym;
        public string m_strCompanyName;
        public double m_fLastPrice;
        public double m_fPrevDayClose;
        public int m_nPriceDisplay;
        public int m_nAvgVolume;
    }

    /// <summary>
    /// A link message between a window and the terminal's base: a symbol change, a link group, or
    /// the base starting or terminating.
    /// </summary>
    public class LinkInfo
    {
        public enum LinkActionEnum
        {
            SEND_LINK_SYM_CHANGE_REV_B,
            SEND_LINK_GROUP_REV_B,
            BASE_STARTING,
            BASE_TERMINATING,
            ACCEPT_LINK_STATUS
        }

        public LinkActionEnum m_action;
        public string m_strSym;
        public string m_strExch;
        public int m_nGroup;
        public List<int> m_listLinkGroup = new List<int>();
    }
}
