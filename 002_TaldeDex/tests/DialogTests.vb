Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports ExcelStandIn
Imports TaldeDex
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in's dialog jobs (issue 3: Quote Link, Position Link, Drag 'n Drop, Settings), driven
''' through its menu, dialogs and cells in the Excel stand-in, on positions from the terminal
''' stand-in's file. The terminal calls back through the test thread's WinForms context, as it
''' calls Excel's thread, and the tests pump it while they wait.
''' </summary>
Public Class DialogTests
    Inherits AddInSession

    ''' <summary>
    ''' Three positions: IBM in two accounts and MSFT in one. The Get All test expects them pasted
    ''' as IBM/ACCT1, IBM/ACCT2, MSFT/ACCT1, which is not the order of the file's lines.
    ''' </summary>
    Private Const POSITIONS As String = "bstrSym=IBM bstrInstrument=E bstrAcct=ACCT1 nOpeningPosition=100" & vbLf &
        "bstrSym=MSFT bstrInstrument=E bstrAcct=ACCT1 nSharesBot=200" & vbLf &
        "bstrSym=IBM bstrInstrument=E bstrAcct=ACCT2 nSharesSld=50" & vbLf

    Public Sub New()
        ' The quotes file stays empty, so position cells here get no prices. Only the positions
        ' come from the terminal's file.
        MyBase.New("", POSITIONS)
        ' A regional setting whose list separator is a semicolon.
        Dim culture As CultureInfo = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)
        ' Although the list separator is a semicolon, QuoteRtd and PositionRtd still expect commas
        ' between the RTD arguments. The pasted formulas must therefore not take their separator
        ' from the current culture.
        culture.TextInfo.ListSeparator = ";"
        Thread.CurrentThread.CurrentCulture = culture
    End Sub

#Region "What the user does"
    Private Sub EnableRtd()
        Click("Enable RTD")
    End Sub

    ''' <summary>
    ''' Writing the formula is what a user's typing does. The drag 'n drop test depends on this: the
    ''' add-in reacts to the edited cell.
    ''' </summary>
    Private Sub TypeIn(ByVal strCell As String, ByVal strText As String)
        m_Sheet.Range(strCell).Formula = strText
    End Sub

    ''' <summary>
    ''' Clicks into a dialog's text box, then over to the sheet (the dialog loses the focus) and
    ''' selects cells there.
    ''' </summary>
    Private Sub Pick(ByVal form As Form, ByVal box As TextBox, ByVal strCells As String)
        ' The box gets the focus first, so the dialog knows which box the sheet selection goes
        ' into.
        box.Focus()
        ' OnDeactivate is protected, so it is invoked by reflection to act as if the dialog lost
        ' the focus to the sheet.
        GetType(Form).GetMethod("OnDeactivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {EventArgs.Empty})
        ' The add-in writes the selection into the box. A multi-cell pick for the paste cell keeps
        ' only its top-left cell, as the C5:D6 pick giving $C$5 shows.
        m_Sheet.Range(strCells).Select()
    End Sub

    Private Shared Sub Check(ByVal list As CheckedListBox, ByVal ParamArray aItems() As String)
        ' Every item is set, not just the listed ones, so no checked default from the dialog
        ' carries into a test. Matching is case-sensitive on the item's text.
        For i As Integer = 0 To list.Items.Count - 1
            list.SetItemChecked(i, aItems.Contains(CStr(list.Items(i))))
        Next
    End Sub

    ''' <summary>
    ''' Runs what the user clicks and closes the message box it shows, returning its message (Mono's
    ''' message box form keeps it in msgbox_text); Nothing when no box came up.
    ''' </summary>
    Private Shared Function MessageShownBy(ByVal clicked As Action) As String
        Dim strMessage As String = Nothing
        ' The message box is modal and blocks inside clicked(), so the box can only be found and
        ' closed from the timer's ticks, which its modal loop still runs.
        Using timer As New System.Windows.Forms.Timer With {.Interval = 20}
            AddHandler timer.Tick,
                Sub()
                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    ' No box on this tick: the timer keeps ticking. If none ever comes up, the
                    ' timer is disposed with strMessage still Nothing.
                    If box Is Nothing Then Return
                    strMessage = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                    box.Close()
                End Sub
            timer.Start()
            clicked()
        End Using
        Return strMessage
    End Function

#End Region

#Region "What the sheet shows"
    Private Function Formulas(ByVal strCells As String) As String()
        ' The range is enumerated row by row, so C5:D7 gives C5, D5, C6, D6, C7, D7. An empty cell
        ' gives "".
        Return m_Sheet.Range(strCells).Cast(Of Excel.Range)().Select(Function(c) CStr(c.Formula)).ToArray()
    End Function

    Private Shared Function QuoteRtd(ByVal strSym As String, ByVal strField As String) As String
        ' The exact text the add-in is expected to paste, with exchange "*"; for example
        ' QuoteRtd("IBM", "fLastPrice").
        Return "=RTD(""Quote.Server"", , """ & strSym & """, ""*"", """ & strField & """)"
    End Function

    Private Shared Function PositionRtd(ByVal strSym As String, ByVal strAcct As String) As String
        ' Instrument "E" and field "nPos" are fixed, matching the positions the file holds.
        Return "=RTD(""Position.Server"", , """ & strSym & """, ""E"", """ & strAcct & """, ""nPos"")"
    End Function
#End Region

    <Fact>
    Public Sub QuoteLinkPastesHeadersAndFormulasForTheSymbolsPicked()
        ' A2 is left empty, and the expected paste has only two symbol rows, so a blank cell in
        ' the picked range yields no row.
        TypeIn("A1", "IBM") : TypeIn("A3", "msft")
        EnableRtd()
        Click("Quote Server...")
        Dim form As QuoteLink = RtdGlobal.formQuoteLink
        Check(form.listboxQuoteLinkColumns, "Symbol", "Last Price")
        form.checkQuoteLinkHeaders.Checked = True
        Pick(form, form.textboxQuoteLinkCellRange, "A1:A3")
        Pick(form, form.textboxQuoteLinkPasteCell, "C5:D6")
        ' The range box holds the absolute address of the whole pick. The paste box holds only the
        ' first cell of C5:D6.
        Assert.Equal({"$A$1:$A$3", "$C$5"}, {form.textboxQuoteLinkCellRange.Text, form.textboxQuoteLinkPasteCell.Text})

        form.buttonConnect.PerformClick()
        ' The symbol cell keeps the text as typed ("msft"), while the formula carries it
        ' uppercased.
        Assert.Equal({"Symbol", "Last Price", "IBM", QuoteRtd("IBM", "fLastPrice"), "msft", QuoteRtd("MSFT", "fLastPrice")}, Formulas("C5:D7"))
        ' The header above the numeric column is right-aligned.
        Assert.Equal(Excel.XlHAlign.xlHAlignRight, m_Sheet.Range("D5").HorizontalAlignment)
    End Sub

    ''' <summary>
    ''' Opens Position Link with the Symbol, Account and Pos columns, no headers: Get All when strUse
    ''' is empty, else the given use of the cells in strRange; pastes at strPaste.
    ''' </summary>
    Private Function LinkPositions(ByVal strUse As String, ByVal strRange As String, ByVal strPaste As String) As PositionLink
        Click("Position Server...")
        Dim form As PositionLink = RtdGlobal.formPositionLink
        Check(form.listboxPositionLinkColumns, "Symbol", "Account", "Pos")
        form.checkPositionLinkHeaders.Checked = False
        ' An empty strUse means Get All, and strRange is then not used.
        If strUse = "" Then
            form.radioPositionLinkGetAll.PerformClick()
        Else
            form.radioPositionLinkGetSpecific.PerformClick()
            form.comboboxPositionLinkUse.Text = strUse
            form.textboxPositionLinkCellRange.Text = strRange
        End If
        form.textboxPositionLinkPasteCell.Text = strPaste
        Return form
    End Function

    <Fact>
    Public Sub PositionLinkPastesAllPositionsOnceTheLastArrivesThenPlacesNewOnes()
        EnableRtd()
        Dim form As PositionLink = LinkPositions("", "", "A1")
        form.checkPositionLinkHeaders.Checked = True
        form.checkPositionLinkAddNew.Checked = True
        Pick(form, form.textboxPositionLinkPasteCell, "B2")
        form.buttonConnect.PerformClick()
        ' Right after Connect nothing is pasted yet: Get All waits until the last of the
        ' terminal's positions has arrived.
        Assert.Equal("", Formulas("B2")(0))

        WaitFor(Function() Formulas("B2")(0) <> "")
        ' A header row, the three positions, and an empty row below them show that nothing extra
        ' was pasted.
        Assert.Equal({"Symbol", "Account", "Pos",
                      "IBM", "ACCT1", PositionRtd("IBM", "ACCT1"),
                      "IBM", "ACCT2", PositionRtd("IBM", "ACCT2"),
                      "MSFT", "ACCT1", PositionRtd("MSFT", "ACCT1"),
                      "", "", ""}, Formulas("B2:D6"))

        ' A new position for each placement, named after it; the custom cells are B3 and B6.
        For Each strPlace As String In {"InsertLast", "InsertCustom B3", "PasteLast", "PasteCustom B6"}
            ' The trailing space makes Split give at least two parts. "InsertLast " gives
            ' {"InsertLast", ""}, so aPlace(1) is "" when no custom cell is named, and
            ' "InsertCustom B3 " gives "B3".
            Dim aPlace() As String = (strPlace & " ").Split(" "c)
            form = LinkPositions("", "", "B2")
            form.buttonSettings.PerformClick()
            Dim settings As NewPositionSettings = RtdGlobal.formNewPositionSettings
            ' The radio button is found by name, e.g. radioInsertLast, anywhere in the dialog's
            ' control tree.
            CType(settings.Controls.Find("radio" & aPlace(0), True)(0), RadioButton).PerformClick()
            If aPlace(1) <> "" Then Pick(settings, settings.textboxCustomCell, aPlace(1))
            settings.buttonOk.PerformClick()
            ' Cancel closes Position Link without pasting again; the placement chosen in the
            ' settings dialog is what the next new position follows.
            form.buttonCancel.PerformClick()
            ' Each new position's symbol is the placement's own name, so the wait below can spot
            ' its row in column B.
            File.AppendAllText(Path.Combine(m_strScratch, "positions.txt"), "bstrSym=" & aPlace(0) & " bstrInstrument=E bstrAcct=ACCT9" & vbLf)
            WaitFor(Function() Formulas("B1:B20").Contains(aPlace(0)))
        Next
        ' Trace from B2 Symbol, B3 IBM, B4 IBM, B5 MSFT. InsertLast adds B6. InsertCustom at B3
        ' pushes the rest down one row, putting MSFT at B6 and InsertLast at B7. PasteLast writes
        ' B8. PasteCustom at B6 overwrites the MSFT row.
        Assert.Equal({"", "Symbol", "InsertCustom", "IBM", "IBM", "PasteCustom", "InsertLast", "PasteLast", ""}, Formulas("B1:B9"))
        ' The inserted InsertLast row moved down to row 7 together with its account and formula.
        Assert.Equal({"ACCT9", PositionRtd("InsertLast", "ACCT9")}, Formulas("C7:D7"))
    End Sub

    <Fact>
    Public Sub PositionLinkPicksPositionsBySymbolOrByAccount()
        TypeIn("A1", "ibm") : TypeIn("B1", "acct2") : TypeIn("A2", "MSFT") : TypeIn("B2", "ACCT1")
        EnableRtd()
        LinkPositions("Symbol & Account", "A1:B2", "D1").buttonConnect.PerformClick()
        ' Symbol & Account pastes at once without waiting for the terminal. The cells keep the
        ' typed case, and the formulas are uppercased.
        Assert.Equal({"ibm", "acct2", PositionRtd("IBM", "ACCT2"), "MSFT", "ACCT1", PositionRtd("MSFT", "ACCT1")}, Formulas("D1:F2"))

        ' With Symbol Only, rows come from the terminal's positions for each symbol, so the test
        ' waits for the paste to appear.
        LinkPositions("Symbol Only", "A1:A2", "D4").buttonConnect.PerformClick()
        WaitFor(Function() Formulas("D4")(0) <> "")
        ' The formulas pasted first connected IBM's ACCT2 before the terminal's positions came in.
        Assert.Equal({"ibm", "ACCT2", PositionRtd("IBM", "ACCT2"),
                      "ibm", "ACCT1", PositionRtd("IBM", "ACCT1"),
                      "MSFT", "ACCT1", PositionRtd("MSFT", "ACCT1"),
                      "", "", ""}, Formulas("D4:F7"))

        LinkPositions("Account Only", "B1:B2", "D8").buttonConnect.PerformClick()
        ' Account Only: the symbols come from the terminal's data, in its case. The test expects
        ' the rows at once, since the previous step already waited for the positions.
        Assert.Equal({"IBM", "ACCT2", PositionRtd("IBM", "ACCT2"),
                      "IBM", "ACCT1", PositionRtd("IBM", "ACCT1"),
                      "MSFT", "ACCT1", PositionRtd("MSFT", "ACCT1"),
                      "", "", ""}, Formulas("D8:F11"))
    End Sub

    <Fact>
    Public Sub DroppedStringsBecomeQuoteOrPositionRows()
        EnableRtd()
        Click("Drag 'n Drop...")
        Dim form As DragDropSettings = RtdGlobal.formDragDropSettings
        Check(form.listboxDragDropQuoteColumns, "Symbol", "Last Price")
        ' Quote headers are checked, but position headers are not. Accordingly F2:H2 above the
        ' position row stays empty, while B2 gets the quote header.
        form.checkDragDropQuoteHeaders.Checked = True
        Check(form.listboxDragDropPositionColumns, "Symbol", "Account", "Pos")
        form.buttonOk.PerformClick()

        ' A "~"-separated tag=value string typed into B3 is replaced by quote rows from B3 down,
        ' with the header one row above at B2; tag 1 gives the symbol.
        TypeIn("B3", "1=IBM~1=msft")
        Assert.Equal({"Symbol", "Last Price", "IBM", QuoteRtd("IBM", "fLastPrice"), "msft", QuoteRtd("MSFT", "fLastPrice")}, Formulas("B2:C4"))
        ' Tag 3 gives the account. Symbol and account together make a position row.
        TypeIn("F3", "1=IBM~3=ACCT1")
        Assert.Equal({"", "", "", "IBM", "ACCT1", PositionRtd("IBM", "ACCT1")}, Formulas("F2:H3"))
    End Sub

    <Fact>
    Public Sub SettingsSetTheThrottleIntervalAndRefuseBadValues()
        Click("Settings...")
        Dim form As Settings = RtdGlobal.formSettings
        ' The dialog opens showing 2000 as the throttle.
        Assert.Equal("2000", form.textboxThrottle.Text)
        form.textboxThrottle.Text = "abc"
        Assert.Equal("You must enter a valid number for the RTD Throttle Interval.", MessageShownBy(AddressOf form.buttonOK.PerformClick))
        form.textboxThrottle.Text = "-5"
        Assert.Equal("You must enter a non-negative number for the RTD Throttle Interval.", MessageShownBy(AddressOf form.buttonOK.PerformClick))
        ' After both refused values the throttle is unchanged and the dialog is still registered
        ' in cCurrentForms. Each kind of bad value has its own message.
        Assert.Equal(2000, m_Host.Application.RTD.ThrottleInterval)
        Assert.True(RtdGlobal.cCurrentForms.Contains("formSettings"))

        form.textboxThrottle.Text = "500"
        ' A valid value shows no message, sets Excel's throttle, and removes the dialog from
        ' cCurrentForms.
        Assert.Null(MessageShownBy(AddressOf form.buttonOK.PerformClick))
        Assert.Equal(500, m_Host.Application.RTD.ThrottleInterval)
        Assert.False(RtdGlobal.cCurrentForms.Contains("formSettings"))
    End Sub

    <Fact>
    Public Sub DecodeFixStringSortsValuesByTagAndFailsOnTooLargeTags()
        Dim info As New DragAndDropInfo()
        ' The segments trace as follows. "1=IBM" and "1 =MSFT" (the space before "=" still reads
        ' as tag 1) go to the symbols. "2= IBM 240119C150 " goes to the underlyings, trimmed.
        ' "3=ACCT1" goes to the accounts. "11=NOT", "junk" and "9=X" land in none of these three
        ' lists.
        info.DecodeFixString("1=IBM~2= IBM 240119C150 ~3=ACCT1~1 =MSFT~11=NOT~junk~9=X")
        ' A second call appends to the lists rather than replacing them, giving a third symbol.
        info.DecodeFixString("1=IBM")
        Assert.Equal({"IBM", "MSFT", "IBM"}, info.m_listSymb.Cast(Of String)())
        Assert.Equal({"IBM 240119C150"}, info.m_listUnderlying.Cast(Of String)())
        Assert.Equal({"ACCT1"}, info.m_listAcct.Cast(Of String)())

        info.Clear()
        ' A tag beyond Integer's range throws OverflowException. The lists stay empty, since Clear
        ' emptied them and the failing call added nothing.
        Assert.Throws(Of OverflowException)(Function() info.DecodeFixString("99999999999=IBM"))
        Assert.Empty(info.m_listSymb)
    End Sub

End Class
