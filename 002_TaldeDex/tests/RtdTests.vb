Imports ExcelStandIn
Imports SterlingLib
Imports TaldeDex
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in's RTD jobs (issue 3, jobs 1, 2 and 7), run through =RTD() cells of the Excel stand-in
''' fed by the terminal stand-in's files in a scratch folder, and the rules those jobs rest on.
''' </summary>
Public Class RtdTests
    Inherits AddInSession

    ''' <summary>
    ''' From this IBM snap: change 121.5 - 120 = 1.5, %change 1.5 / 120 * 100 = 1.25, P/E 121.5 /
    ''' 9.5, and market cap 121.5 * 900000000.
    ''' </summary>
    Private Const IBM As String = "bstrSymbol=IBM fLastPrice=121.5 fClosePrice=120 fBidPrice=121.4 fAskPrice=121.6 fEps=9.5 nSharesOutstanding=900000000"
    ''' <summary>
    ''' MSFT carries valid indicators for Ind High 416.5. XYZ, with nMdxMsgType=1, is expected to
    ''' show Imbalance 25000.
    ''' </summary>
    Private Const OTHERS As String = "bstrSymbol=MSFT fLastPrice=415 fClosePrice=410 bValidIndicators=1 fIndicatorHigh=416.5 fIndicatorLow=414" & vbLf &
                                     "bstrSymbol=XYZ fLastPrice=20 fClosePrice=21 nMdxMsgType=1 nImbalance=25000"

    Public Sub New()
        ' 100 shares at a cost of -12000 with fReal 50: at a last price of 121.5, $Unreal is 100 *
        ' 121.5 - 12000 = 150 and $Total P/L is 150 + 50 = 200.
        MyBase.New(IBM & vbLf & OTHERS, "bstrSym=IBM bstrInstrument=E bstrAcct=ACCT1 nOpeningPosition=100 fPositionCost=-12000 fClosePrice=120 fReal=50")
        ' A 50 ms throttle lets refreshes reach the cells quickly; the add-in's default is 2000.
        m_Host.Application.RTD.ThrottleInterval = 50
    End Sub

    Private Function Cell(ByVal strAddress As String) As Object
        Return m_Sheet.Range(strAddress).Value
    End Function

    Private Overloads Sub WaitFor(ByVal strAddress As String, ByVal fValue As Double)
        ' The overload waits until the cell holds a number within 0.000001 of fValue. Text such as
        ' "Waiting..." keeps it waiting.
        WaitFor(Function() TypeOf Cell(strAddress) Is Double AndAlso Math.Abs(CDbl(Cell(strAddress)) - fValue) < 0.000001)
    End Sub

    <Fact>
    Public Sub QuoteCellsShowSnapsUpdatesDerivedAndMarketDataValues()
        Dim aColumns As String() = {"Last Price", "Change", "%Change", "PE", "Mkt Cap"}
        For i As Integer = 0 To aColumns.Length - 1
            m_Sheet.Cells(1, i + 1).Formula = RtdGlobal.ExcelHandle.QuoteFormula("IBM", "*", aColumns(i))
        Next
        m_Sheet.Range("A2").Formula = RtdGlobal.ExcelHandle.QuoteFormula("MSFT", "*", "Ind High")
        m_Sheet.Range("B2").Formula = RtdGlobal.ExcelHandle.QuoteFormula("XYZ", "*", "Imbalance")
        ' Before any refresh the cell shows "Waiting...". Entering an RTD formula alone has
        ' already turned RTD on, as the menu caption shows.
        Assert.Equal("Waiting...", Cell("A1"))
        Assert.Equal("Disable RTD", m_Host.MenuBar.Item("RTDLink").Item(1).Caption)

        WaitFor("A1", 121.5)
        WaitFor("B1", 1.5)
        WaitFor("C1", 1.25)
        WaitFor("D1", 121.5 / 9.5)
        WaitFor("E1", 121.5 * 900000000.0)
        WaitFor("A2", 416.5)
        ' Imbalance is compared with Equals against the Integer 25000, so it must arrive as an
        ' Integer, not a Double.
        WaitFor(Function() Equals(Cell("B2"), 25000))

        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), IBM.Replace("fLastPrice=121.5", "fLastPrice=126") & vbLf & OTHERS)
        WaitFor("A1", 126)
        ' At 126: change 126 - 120 = 6 and %change 6 / 120 * 100 = 5.
        WaitFor("B1", 6)
        WaitFor("C1", 5)

        ' A cell whose formula changes drops its topic from the server.
        Dim nItems As Integer = RtdGlobal.cQuoteItems.Count
        m_Sheet.Range("E1").Formula = ""
        ' Clearing E1 drops exactly the Mkt Cap topic.
        Assert.Equal(nItems - 1, RtdGlobal.cQuoteItems.Count)

        ' A server left with no cell is terminated; started again, it registers its symbols anew.
        m_Sheet.Range("A1:D2").Formula = ""
        m_Sheet.Range("A1").Formula = RtdGlobal.ExcelHandle.QuoteFormula("IBM", "*", "Last Price")
        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), IBM.Replace("fLastPrice=121.5", "fLastPrice=130") & vbLf & OTHERS)
        ' The new price reaching A1 shows the restarted server registered IBM again.
        WaitFor("A1", 130)
    End Sub

    <Fact>
    Public Sub PositionCellsShowThePositionAndMoveWithQuotes()
        Dim aColumns As String() = {"Pos", "$Unreal", "$Total P/L", "Last Price", "Close Price", "Change", "OPP", "QtySldLong"}
        For i As Integer = 0 To aColumns.Length - 1
            m_Sheet.Cells(1, i + 1).Formula = RtdGlobal.ExcelHandle.PositionFormula("IBM", "*", "ACCT1", aColumns(i))
        Next
        ' Pos is compared as the Integer 100.
        WaitFor(Function() Equals(Cell("A1"), 100))
        WaitFor("D1", 121.5)
        WaitFor("B1", 150)
        WaitFor("C1", 200)
        WaitFor("E1", 120)
        WaitFor("F1", 1.5)
        ' OPP shows the position's close price, 120.
        WaitFor("G1", 120)

        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), IBM.Replace("fLastPrice=121.5", "fLastPrice=126") & vbLf & OTHERS)
        WaitFor("D1", 126)
        ' At 126: 100 * 126 - 12000 = 600 unrealized, plus 50 realized gives a total of 650.
        WaitFor("B1", 600)
        WaitFor("C1", 650)
        WaitFor("F1", 6)

        ' The fields are appended to the same line, with no newline, so they update the IBM/ACCT1
        ' position: 100 - 40 = 60, with 40 sold long.
        File.AppendAllText(Path.Combine(m_strScratch, "positions.txt"), " nSharesSld=40 nSharesSldLong=40")
        WaitFor(Function() Equals(Cell("A1"), 60) AndAlso Equals(Cell("H1"), 40))
        ' The cost stays at -12000, so $Unreal becomes 60 * 126 - 12000 = -4440.
        WaitFor("B1", 60 * 126 - 12000)

        m_Sheet.Range("A1:H1").Formula = ""
        m_Sheet.Range("A1").Formula = RtdGlobal.ExcelHandle.PositionFormula("IBM", "*", "ACCT1", "Pos")
        File.WriteAllText(Path.Combine(m_strScratch, "positions.txt"), "bstrSym=IBM bstrInstrument=E bstrAcct=ACCT1 nOpeningPosition=100 nSharesSld=70")
        ' After the cells were cleared and one was entered again, the position comes through anew:
        ' 100 - 70 = 30.
        WaitFor(Function() Equals(Cell("A1"), 30))
    End Sub

    <Fact>
    Public Sub TerminalShutdownResetsTheMenu()
        Dim menu As BarNode = m_Host.MenuBar.Item("RTDLink")
        menu.Item("Enable RTD").Click()
        ' The test expects the add-in to react to this file in the terminal's folder as to the
        ' terminal closing.
        File.WriteAllText(Path.Combine(m_strScratch, "shutdown"), "")
        WaitFor(Function() menu.Item(1).Caption = "Enable RTD")
        ' Only Enable RTD, Settings and About stay enabled.
        Assert.Equal({True, False, False, False, True, True}, menu.Controls.Select(Function(n) n.Enabled))
        Assert.Null(RtdGlobal.ELLEDORQuote)
        Assert.False(RtdGlobal.bRTDEnabled)
    End Sub

    <Theory>
    <InlineData("ibm", "IBM", "*")>
    <InlineData("ibm.n", "IBM", "N")>
    <InlineData("IbM", "IbM", "*")>
    <InlineData("$tick.x", "$tick.x", "*")>
    <InlineData("esz4.n", "ESZ4.N", "*")>
    <InlineData("eur/usd", "EUR/USD", "X")>
    Public Sub SymbolEntriesGiveSymbolAndExchange(ByVal strEntered As String, ByVal strSym As String, ByVal strExch As String)
        Dim strGotSym As String = Nothing, strGotExch As String = Nothing
        ' GetSymAndExch splits the entry, and FormatSymAndExch then normalizes both parts. Per the
        ' data, "ibm.n" gives IBM on N, mixed case "IbM" is kept, "esz4.n" stays one symbol on
        ' "*", and "eur/usd" gives EXCH X.
        RtdGlobal.GetSymAndExch(strGotSym, strGotExch, strEntered)
        RtdGlobal.FormatSymAndExch(strGotSym, strGotExch)
        Assert.Equal({strSym, strExch}, {strGotSym, strGotExch})
    End Sub

    <Fact>
    Public Sub SymIsFutureOnADigitOrLeadingSlashUnderTwelveCharacters()
        ' ESZ4 has a digit and /ES starts with a slash, so both count as futures. IBM has neither.
        ' ABCDEFGHIJK1 has a digit but is twelve characters long, so it does not count.
        Assert.Equal({True, True, False, False}, {"ESZ4", "/ES", "IBM", "ABCDEFGHIJK1"}.Select(Function(s) RtdGlobal.SymIsFuture(s)))
    End Sub

    <Fact>
    Public Sub DerivedQuoteValuesComeFromLastCloseEpsAndShares()
        ' No trade yet: the close stands for the last; with no EPS there is no P/E.
        Dim q As New QuoteData
        q.OnQuoteSnap(New structELLEDORQuoteSnap With {.bstrSymbol = "ABC", .bstrExch = "*", .fClosePrice = 40, .nSharesOutstanding = 10})
        ' Last falls back to the close, 40, so change and %change are 0. P/E is 0 with no EPS, and
        ' market cap is 40 * 10 = 400.
        Assert.Equal({40, 0, 0, 0, 400}, {q.fLastPrice, q.fNetChange, q.fPercentChange, q.fPE, q.fMarketCap})

        ' No close: the percent change is 0, not a division by zero.
        q.OnQuoteSnap(New structELLEDORQuoteSnap With {.bstrSymbol = "ABC", .bstrExch = "*", .fLastPrice = 10})
        ' The second snap replaces the first: last 10 with close 0 gives change 10 and %change 0.
        Assert.Equal({10, 0}, {q.fNetChange, q.fPercentChange})
    End Sub

    <Fact>
    Public Sub PositionProfitAndLossFollowThePrices()
        ' An option is valued at the bid/ask midpoint, times the shares per contract.
        Dim o As New PositionData
        o.OnPositionUpdate(New structELLEDORPositionUpdate With {.bstrSym = "XYZ", .bstrInstrument = "O", .bstrAcct = "A1",
            .nSharesBot = 2, .nSharesPerContract = 100, .fPositionCost = -220})
        o.fBidPrice = 1.1
        o.fAskPrice = 1.2
        ' 2 contracts * 100 shares * midpoint 1.15 = 230, less the cost of 220, gives 10.
        Assert.Equal(10, o.fUnreal, 6)
        o.fLastPrice = 3
        ' The total P/L stays 10 after the last price is set to 3, so the option's value still
        ' follows the midpoint rather than the last price.
        Assert.Equal(10, o.fDollarsTotalPL, 6)

        ' A flat position has no average price.
        o.OnPositionUpdate(New structELLEDORPositionUpdate With {.bstrSym = "XYZ", .bstrInstrument = "O", .bstrAcct = "A1", .nSharesBot = 2, .nSharesSld = 2, .fReal = 30})
        ' Bought 2 and sold 2 gives a position of 0 and an average price of 0, leaving the total
        ' P/L at the realized 30.
        Assert.Equal({0, 0, 30}, {o.nPos, o.fPosAvgPrc, o.fDollarsTotalPL})
    End Sub

    Private Class Callback
        Implements Excel.IRTDUpdateEvent
        ''' <summary>
        ''' Counts the server's UpdateNotify calls.
        ''' </summary>
        Public nNotified As Integer
        Public Sub UpdateNotify() Implements Excel.IRTDUpdateEvent.UpdateNotify
            nNotified += 1
        End Sub
    End Class

    <Fact>
    Public Sub RefreshDataSendsEachPendingTopicOnceWithItsNewestValue()
        ' With no throttle the server notifies Excel at each change.
        m_Host.Application.RTD.ThrottleInterval = 0
        Dim server As New QuoteServerClass
        Dim cb As New Callback
        ' The server is started directly with the counting callback, without going through Excel.
        server.ServerStart(cb)
        Dim q As New QuoteData
        ' Topic ids 7 and 8, keyed by field name, tie each field to its RTD topic.
        q.cQuoteItems.Add(New QuoteItem("ABC.*", "fLastPrice", 7), "fLastPrice")
        q.cQuoteItems.Add(New QuoteItem("ABC.*", "nBidSize", 8), "nBidSize")
        q.fLastPrice = 1
        q.nBidSize = 5
        ' Three changes on two topics; fLastPrice changed twice.
        q.fLastPrice = 2

        Dim nCount As Integer
        Dim aData As Array = server.RefreshData(nCount)
        Assert.Equal(2, nCount)
        ' Row 0 holds the topic id and row 1 the value, one column per topic. fLastPrice reports
        ' only its newest value, 2.0.
        Assert.Equal(New Object() {7, 2.0, 8, 5}, {aData(0, 0), aData(1, 0), aData(0, 1), aData(1, 1)})
        ' Each change notified Excel once.
        Assert.Equal(3, cb.nNotified)
        aData = server.RefreshData(nCount)
        ' The first call consumed the pending topics, so the second returns zero columns.
        Assert.Equal({0, 0}, {nCount, aData.GetLength(1)})
    End Sub

End Class
