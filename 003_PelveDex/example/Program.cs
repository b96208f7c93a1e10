/*
 * Exercises both directions of the wire without a socket. A ChartRqstMsg is filled and encoded to
 * text. A hand-built reply is then framed with an encoding-1 header, read back into a bare BaseMsg
 * header the way a receiver would, taken over by ChartRplyMsg and decoded into bars.
 */
using System;
using System.Text;
using PelveDex;

// Encodes a chart request as StockChart sends it, then frames and decodes a chart reply as the
// terminal would send it back.
class Program
{
    static void Main()
    {
        ChartRqstMsg rqst = new ChartRqstMsg();
        rqst.m_strSym = "MSFT";
        rqst.m_chExch = (sbyte)'*';
        rqst.m_strStartTime = "20240102000000";
        rqst.m_strEndTime = "20240102235959";
        rqst.m_nGranularity = 3;
        rqst.m_nInterval = 5;
        rqst.m_nMinItems = 402;
        rqst.m_strSourceHostName = "StationUser";
        rqst.m_strSourceIp = "127.0.0.1";
        string strRqst = "";
        // m_chEncoding is not ELLEDOR_MSG_TYPE_2, so the text comes out as 1=<6-digit body
        // length>~2=<4-digit type>~ followed by the body.
        rqst.ElledorEncode(ref strRqst);
        Console.WriteLine("request: " + strRqst);

        string strBody = "3=Terminal~4=127.0.0.1~5=7000~6=42~23=MSFT~26=127~"
            + "88=1~89=1200~66=370.5~67=369.8~90=370~91=370.25~92=202401020930~"
            + "88=2~89=800~66=370.9~67=370.1~90=370.25~91=370.75~92=0935~";
        // The frame header is 16 characters: "1=" (2), six length digits, "~2=" (3), four type
        // digits and "~" (1).
        byte[] data = Encoding.ASCII.GetBytes("1=" + strBody.Length.ToString("D6") + "~2=0069~" + strBody);

        // what DataSocketNet does with a received encoding-1 message
        BaseMsg msg = new BaseMsg();
        msg.m_chEncoding = MsgEncoding.ELLEDOR_MSG_TYPE_1;
        // The length digits sit at offsets 2 to 7 and the type digits at offsets 11 to 14 of that
        // header.
        msg.m_nMsgBodyLen = int.Parse(Encoding.ASCII.GetString(data, 2, 6));
        msg.m_nMsgType = (MsgTypesNet)int.Parse(Encoding.ASCII.GetString(data, 11, 4));
        msg.m_nMsgLen = msg.m_nMsgBodyLen + 16;
        msg.m_nStartOfMsgBody = 16;
        msg.SetMsgStr(ref data, 0);
        if (!msg.ElledorDecodeRoutingInfo())
            throw new InvalidOperationException("no routing info");

        // From here rply owns the record, while msg borrows it through FLAG_NO_DELETE.
        ChartRplyMsg rply = new ChartRplyMsg(ref msg);
        rply.ElledorDecode();
        Console.WriteLine("reply: {0} from {1}, {2} bars", rply.m_strSym, rply.m_strSourceHostName, rply.GetChartItemCount());
        ChartItem ci = rply.GetFirstChartItem();
        for (int i = 0; i < rply.GetChartItemCount(); i++, ci = rply.GetNextChartItem())
            Console.WriteLine("  {0} open {1} high {2} low {3} close {4} volume {5}",
                ci.m_strTime, ci.m_fInPrice, ci.m_fHighPrice, ci.m_fLowPrice, ci.m_fOutPrice, ci.m_nVolume);
        // Only owners free records; msg's borrowed record is left to rply, so msg needs no
        // Dispose.
        rply.Dispose();
        rqst.Dispose();
    }
}
