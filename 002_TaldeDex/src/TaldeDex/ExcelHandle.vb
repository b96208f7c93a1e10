' Writes =RTD formulas for quotes and positions into Excel cells and keeps the add-in's menu in
' step with the RTD state. The class holds the live application, workbook and worksheet, kept
' current by application events, and every paste writes to that worksheet using column lists,
' addresses and flags from RtdGlobal. Position pastes that need the position map first set
' strWaitingState, register for positions and return; OnGotLastPosition later clears the state and
' runs the paste again. A settings form picks a cell by setting a focus flag and form name, which
' the next selection change fills in.
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

Namespace TaldeDex
''' <summary>
''' The Guid and ProgId attributes give the class a fixed COM identity, so it can be created and
''' reached by that ProgId as well as from .NET.
''' </summary>
<Guid("DC9711C9-628C-4C44-9EE0-FD0422EEE774"), ProgId("TaldeDex.ExcelHandle")> _
Public Class ExcelHandleClass

    'Global Vars
    Dim WithEvents m_ExcelApp As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' Declared WithEvents beside the application; the SheetActivate and WorkbookActivate handlers
    ''' reassign it so that it tracks the sheet the user is on.
    ''' </summary>
    Dim WithEvents m_Worksheet As Microsoft.Office.Interop.Excel.Worksheet
    ''' <summary>
    ''' Replaced on each WorkbookActivate; its ActiveSheet then seeds m_Worksheet.
    ''' </summary>
    Dim WithEvents m_Workbook As Workbook

    ''' <summary>
    ''' Name of the settings form that most recently handed focus to the sheet. SheetSelectionChange
    ''' compares it with "formQuoteLink", "formPositionLink" or "formNewPositionSettings" before it
    ''' writes any text box.
    ''' </summary>
    Dim m_strFormThatLostFocus As String
    ''' <summary>
    ''' Non-empty while a position paste waits for the position map. It holds "GetAll", "Symbol
    ''' Only" or "Account Only", and OnGotLastPosition treats any non-empty value as a pending
    ''' paste.
    ''' </summary>
    Dim m_strWaitingState As String
    ''' <summary>
    ''' Each of these focus flags marks one form text box that waits for a cell address.
    ''' SheetSelectionChange clears a flag once it has filled the matching box, so only the next
    ''' selection is captured.
    ''' </summary>
    Dim m_bQuoteLinkCellRangeFocus As Boolean
    Dim m_bQuoteLinkPasteCellFocus As Boolean
    Dim m_bPositionLinkCellRangeFocus As Boolean
    Dim m_bPositionLinkPasteCellFocus As Boolean
    Dim m_bNewPosSetingsCustomCellFocus As Boolean
    ''' <summary>
    ''' Starts False in the constructor. Until it is True, the get-all, symbol-only and account-only
    ''' position pastes only register for positions and defer the paste.
    ''' </summary>
    Dim m_bGotAllPositions As Boolean


    'Constructor
    Public Sub New(ByRef applicationObject As Microsoft.Office.Interop.Excel.Application)
        ' Only the application reference comes from the caller. The sheet and workbook are
        ' whatever is active now, and the event handlers keep them current later.
        m_ExcelApp = applicationObject
        m_Worksheet = m_ExcelApp.ActiveSheet
        m_Workbook = m_ExcelApp.ActiveWorkbook
        m_bGotAllPositions = False
    End Sub

    ''' <summary>
    ''' Finds the add-in's popup on the "Worksheet Menu Bar" by its title in RtdGlobal. It renames
    ''' the "Enable RTD" button to "Disable RTD" and enables the three settings buttons. The button
    ''' is looked up by its current caption, so this call works only after the caption was last set
    ''' to "Enable RTD", as the shutdown method below leaves it.
    ''' </summary>
    Public Sub OnAutoEnable()
        'Change Enable/Disable Button to 'Disable RTD'

        Dim btnDisableEnable, btnDragDrop, btnPositionServer, btnQuoteServer As CommandBarButton
        Dim popupDeveloper As CommandBarPopup

        popupDeveloper = Me.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls.Item(RtdGlobal.strCurMenuTitle)

        btnDisableEnable = popupDeveloper.Controls.Item("Enable RTD")
        btnQuoteServer = popupDeveloper.Controls.Item("Quote Server...")
        btnPositionServer = popupDeveloper.Controls.Item("Position Server...")
        btnDragDrop = popupDeveloper.Controls.Item("Drag 'n Drop...")

        btnDisableEnable.Caption = "Disable RTD"
        btnDisableEnable.Enabled = True
        btnQuoteServer.Enabled = True
        btnPositionServer.Enabled = True
        btnDragDrop.Enabled = True

    End Sub

    ''' <summary>
    ''' Reverses OnAutoEnable. It looks the button up as "Disable RTD", renames it back to "Enable
    ''' RTD" and keeps it enabled so the user can turn RTD on again, while the three settings
    ''' buttons are disabled. The two methods must alternate, because each depends on the caption
    ''' the other one set.
    ''' </summary>
    Public Sub OnELLEDORShutdown()
        'Enabled Set(False) on all developer setting buttons.

        Dim btnDisableEnable, btnDragDrop, btnPositionServer, btnQuoteServer As CommandBarButton
        Dim popupDeveloper As CommandBarPopup

        popupDeveloper = Me.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls.Item(RtdGlobal.strCurMenuTitle)

        btnDisableEnable = popupDeveloper.Controls.Item("Disable RTD")
        btnQuoteServer = popupDeveloper.Controls.Item("Quote Server...")
        btnPositionServer = popupDeveloper.Controls.Item("Position Server...")
        btnDragDrop = popupDeveloper.Controls.Item("Drag 'n Drop...")

        btnDisableEnable.Caption = "Enable RTD"
        btnDisableEnable.Enabled = True
        btnQuoteServer.Enabled = False
        btnPositionServer.Enabled = False
        btnDragDrop.Enabled = False

    End Sub

    ''' <summary>
    ''' Sets Excel's RTD throttle interval and, when a quote server exists, its timer to the same
    ''' number of milliseconds, so both run on one rate. For example, 2000 gives Excel a 2000 ms
    ''' throttle and SetTimer(2000) on the server.
    ''' </summary>
    Sub SetRTDThrottleInterval(ByVal nMillisecs As Integer)

        ExcelApp.RTD.ThrottleInterval = nMillisecs

        If Not IsNothing(RtdGlobal.QuoteServer) Then
            RtdGlobal.QuoteServer.SetTimer(nMillisecs)
        End If

    End Sub

    ''' <summary>
    ''' Builds a quote block: an optional header row of column names, then one row per non-blank
    ''' symbol cell, with one column per entry of cQuoteLinkColumns. "Symbol" columns receive the
    ''' raw cell text and every other column receives a Quote.Server RTD formula. Existing cell
    ''' contents in the block are overwritten.
    ''' </summary>
    Public Sub OnQuoteLinkConnect()
        Dim strSym, strFormattedSym, strFormattedExch As String
        Dim colSymbolText As New Collection()
        Dim colFormulaArgs As New Collection()
        Dim i, j, StartRow, StartCol As Integer

        ' Get the cell address (row & column) of the paste area
        StartRow = Worksheet.Range(RtdGlobal.strQuoteLinkPasteCell).Row
        ' The paste cell's row and column anchor the whole block; each later write is an offset
        ' from them.
        StartCol = Worksheet.Range(RtdGlobal.strQuoteLinkPasteCell).Column

        'Find all the non-blank cells in CellRange and save in colSymbolText
        Worksheet.Range(RtdGlobal.strQuoteLinkCellRange).Select()
        ' Selecting the range and walking ExcelApp.Selection visits every cell of a multi-column
        ' range. Blank cells are skipped, so the symbols are packed into consecutive rows.
        For Each SymbolRangeCell As Microsoft.Office.Interop.Excel.Range In ExcelApp.Selection
            If SymbolRangeCell.Text <> "" Then
                colSymbolText.Add(SymbolRangeCell.Text)
            End If
        Next

        'Put Header Row, if necessary
        If RtdGlobal.bQuoteLinkHeaders = True Then
            ' Header cells hold the column names as text. Everything except "Symbol" is
            ' right-aligned to sit over the numeric data.
            For i = 0 To RtdGlobal.cQuoteLinkColumns.Count - 1
                ' Put the cell function in the current cell.
                Worksheet.Cells(StartRow, StartCol + i).Formula = RtdGlobal.cQuoteLinkColumns.Item(i + 1)
                If RtdGlobal.cQuoteLinkColumns.Item(i + 1) <> "Symbol" Then
                    Worksheet.Cells(StartRow, StartCol + i).HorizontalAlignment = XlHAlign.xlHAlignRight
                End If
            Next
            ' With headers on, data starts one row lower. For example, paste cell B2 with headers
            ' puts the first symbol in row 3.
            StartRow = StartRow + 1
        End If

        'Create the formula for non-symbol fields & paste formula to cells
        For i = 0 To colSymbolText.Count - 1
            'Pick out strSym and strExch
            strSym = colSymbolText.Item(i + 1)
            ' The symbol and exchange strings are passed in empty and read back after these two
            ' calls, which fill them from the cell text.
            Call RtdGlobal.GetSymAndExch(strFormattedSym, strFormattedExch, strSym)

            'Load strFormattedSym and strFormattedExch
            Call RtdGlobal.FormatSymAndExch(strFormattedSym, strFormattedExch)

            'Set formatted exchange for stock
            If strFormattedExch = "X" Then strFormattedExch = "*"

            ' Column j of the output always maps to item j+1 of cQuoteLinkColumns, because the
            ' Collection is one-based.
            For j = 0 To RtdGlobal.cQuoteLinkColumns.Count - 1
                If RtdGlobal.cQuoteLinkColumns.Item(j + 1) = "Symbol" Then
                    Worksheet.Cells(StartRow + i, StartCol + j).Formula = strSym
                Else
                    ' For example, a "Last Price" column for symbol IBM on exchange "*" receives
                    ' =RTD("Quote.Server", , "IBM", "*", "fLastPrice").
                    Worksheet.Cells(StartRow + i, StartCol + j).Formula = QuoteFormula(strFormattedSym, strFormattedExch, RtdGlobal.cQuoteLinkColumns.Item(j + 1))
                End If

                ''Set the '(Last Time', '(ExDivDate', '(Cusip', to right align
                If RtdGlobal.cQuoteLinkColumns.Item(j + 1) = "Last Time" Or _
                    RtdGlobal.cQuoteLinkColumns.Item(j + 1) = "ExDivDate" Or _
                    RtdGlobal.cQuoteLinkColumns.Item(j + 1) = "Cusip" Then
                    ' These three fields come back as text, which Excel would left-align, so they
                    ' are right-aligned to match the numeric columns.
                    Worksheet.Cells(StartRow + i, StartCol + j).HorizontalAlignment = XlHAlign.xlHAlignRight
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Pastes position rows in one of four modes. Get-all writes every entry of cPositionMap.
    ''' "Symbol &amp; Account" pairs two columns of the chosen range. "Symbol Only" looks each
    ''' listed symbol up in the map, and "Account Only" filters the map by listed accounts. Get-all,
    ''' symbol-only and account-only need the position map and defer until bGotAllPositions is True.
    ''' "Symbol &amp; Account" writes immediately from the sheet text.
    ''' </summary>
    Public Sub OnPositionLinkConnect()
        Dim colSymbolText As New Collection()
        Dim colAcctText As New Collection()
        Dim NumRows, StartRow, StartCol, i, j, k As Integer
        Dim strSym, strExch, strSymbolText, strAcctText As String
        Dim strSymbolName As String

        ' Get the cell address (row & column) of the paste area
        StartRow = Worksheet.Range(RtdGlobal.strPositionLinkPasteCell).Row
        StartCol = Worksheet.Range(RtdGlobal.strPositionLinkPasteCell).Column

        'Get all the positions and loop through positionmap
        If RtdGlobal.bPositionLinkGetAll = True Then

            ' With no positions yet, the paste is postponed. The waiting state records the mode,
            ' registration happens at most once per RtdGlobal flag, and OnGotLastPosition reruns
            ' this method when positions arrive.
            If bGotAllPositions = False Then


                'set the waiting state so paste ends up happening after position refresh
                strWaitingState = "GetAll"
                'call position server with new symbol
                If RtdGlobal.bRegisteredForPositions = False Then
                    'Regiter with ELLEDOR Positions for current positions.
                    RtdGlobal.ELLEDORPosition.RegisterForPositions()
                    ' Setting the flag right after registering keeps repeated clicks from
                    ' registering twice.
                    RtdGlobal.bRegisteredForPositions = True
                Else
                    'we already have elledor positions, do nothing


                End If

                ' Nothing is written on this pass, not even the header row; the whole paste
                ' happens on the rerun.
                Exit Sub

            End If


            'Put Header Row, if necessary
            If RtdGlobal.bPositionLinkHeaders = True Then
                ' Position headers leave both "Symbol" and "Account" left-aligned and right-align
                ' the rest.
                For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                    ' Put the cell function in the current cell.
                    Worksheet.Cells(StartRow, StartCol + i).Formula = RtdGlobal.cPositionLinkColumns.Item(i + 1)
                    If RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Symbol" And _
                        RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Account" Then
                        Worksheet.Cells(StartRow, StartCol + i).HorizontalAlignment = XlHAlign.xlHAlignRight
                    End If
                Next
                StartRow = StartRow + 1
            End If
            ' cPositionMap is a Collection of Collections. Each inner collection holds
            ' PositionData entries, and each entry becomes its own row.
            For Each CurrentPosition As Collection In RtdGlobal.cPositionMap
                For Each PositionData As PositionData In CurrentPosition
                    strSymbolText = PositionData.strSymbol
                    ' Options are shown with a ".O" suffix in the Symbol column. The formula still
                    ' gets the bare symbol plus the instrument code, for example symbol IBM with
                    ' instrument "O" shows "IBM.O".
                    If PositionData.strInstrument = "O" Then strSymbolText = PositionData.strSymbol & ".O"
                    For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                        If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                            Worksheet.Cells(StartRow, StartCol + i).Formula = strSymbolText
                        ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                            Worksheet.Cells(StartRow, StartCol + i).Formula = PositionData.strAcct
                        Else
                            ' The instrument code goes in as the exchange argument;
                            ' PositionFormula turns "*" into "E" and passes any other code through
                            ' unchanged.
                            Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(PositionData.strSymbol, PositionData.strInstrument, PositionData.strAcct, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                        End If

                    Next
                    ' Rows advance per position and not per outer collection, so all entries stack
                    ' without gaps.
                    StartRow = StartRow + 1
                Next
            Next

        ElseIf RtdGlobal.bPositionLinkGetAll = False Then


            'Symbol/Account
            If RtdGlobal.strPositionLinkUseText = "Symbol & Account" Then
                'Load collection of all the Symbol/Exchanges
                ' Load up arrays symbolText and exchText
                Worksheet.Range(RtdGlobal.strPositionLinkCellRange).Select()

                ' Start at the first cell in the range selection and get its contents
                strSymbolText = ExcelApp.Selection.Cells(1, 1).Text
                ' Reads the first column of the selection downward, since Cells(i + 1, 1) is the
                ' next row, and stops at the first blank cell. Symbols after a gap are not read.
                ' The 999999 bound only caps the loop.
                For i = 1 To 999999
                    If strSymbolText = "" Then Exit For
                    ' If not blank, add it to the collection
                    colSymbolText.Add(strSymbolText)
                    ' Get the contents of the next cell to the right
                    strSymbolText = ExcelApp.Selection.Cells(i + 1, 1).Text
                Next

                ' Start at the first cell in the range selection and get its contents
                strSymbolText = ExcelApp.Selection.Cells(1, 2).Text
                ' The same scan on the selection's second column collects the accounts. Row k of
                ' column 2 pairs with row k of column 1.
                For i = 1 To 999999
                    If strSymbolText = "" Then Exit For
                    ' If not blank, add it to the collection
                    colAcctText.Add(strSymbolText)
                    ' Get the contents of the next cell to the right
                    strSymbolText = ExcelApp.Selection.Cells(i + 1, 2).Text
                Next
                'Puts Header Rows
                If RtdGlobal.bPositionLinkHeaders = True Then
                    ' Header writing happens after both scans, so the header row can land on top
                    ' of the source range when the paste cell sits inside it.
                    For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                        ' Put the cell function in the current cell.
                        Worksheet.Cells(StartRow, StartCol + i).Formula = RtdGlobal.cPositionLinkColumns.Item(i + 1)
                        If RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Symbol" And _
                            RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Account" Then
                            Worksheet.Cells(StartRow, StartCol + i).HorizontalAlignment = XlHAlign.xlHAlignRight
                        End If
                    Next
                    StartRow = StartRow + 1
                End If

                'Put the Symbol/Exchanges
                NumRows = colSymbolText.Count
                ' Pairs stop at the shorter list. For example, 5 symbols and 3 accounts give 3
                ' rows.
                If colSymbolText.Count > colAcctText.Count Then NumRows = colAcctText.Count

                ' Row placement uses StartRow + i. A pair filtered out below leaves its row empty,
                ' so the output keeps the source layout, for example pair 2 skipped gives rows 0,
                ' 1 and 3 filled.
                For i = 0 To NumRows - 1
                    strAcctText = colAcctText.Item(i + 1)
                    strSymbolText = colSymbolText.Item(i + 1)

                    'Pick out strSym and strExch
                    Call RtdGlobal.GetSymAndExch(strSym, strExch, strSymbolText)

                    'Load strSym and strExch formatted
                    Call RtdGlobal.FormatSymAndExch(strSym, strExch)

                    'Get only items that are stocks or options.
                    If strExch = "*" Or strExch = "O" Or strExch = "X" Then

                        'Pastes Cells
                        For j = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                            If RtdGlobal.cPositionLinkColumns.Item(j + 1) = "Symbol" Then
                                Worksheet.Cells(StartRow + i, StartCol + j).Formula = strSymbolText
                            ElseIf RtdGlobal.cPositionLinkColumns.Item(j + 1) = "Account" Then
                                ' The Account column shows the text as typed, while the formula
                                ' gets the upper-cased account.
                                Worksheet.Cells(StartRow + i, StartCol + j).Formula = strAcctText
                            Else
                                Worksheet.Cells(StartRow + i, StartCol + j).Formula = PositionFormula(strSym, strExch, UCase(strAcctText), RtdGlobal.cPositionLinkColumns.Item(j + 1))
                            End If
                        Next

                    End If
                Next
            End If


            'Symbol Only
            If RtdGlobal.strPositionLinkUseText = "Symbol Only" Then

                ' Same deferral as the get-all mode, recorded as "Symbol Only" so
                ' OnGotLastPosition reruns this branch.
                If bGotAllPositions = False Then

                    'set the waiting state so paste ends up happening after position refresh
                    strWaitingState = "Symbol Only"

                    'call position server with new symbol
                    If RtdGlobal.bRegisteredForPositions = False Then
                        'Regiter with ELLEDOR Positions for current positions.
                        RtdGlobal.ELLEDORPosition.RegisterForPositions()
                        RtdGlobal.bRegisteredForPositions = True
                    Else
                        'we already have elledor positions, do nothing


                    End If
                    Exit Sub
                End If

                ' Symbols may sit anywhere in the selected range, and blanks are skipped.
                Worksheet.Range(RtdGlobal.strPositionLinkCellRange).Select()
                For Each SymbolRangeCell As Microsoft.Office.Interop.Excel.Range In ExcelApp.Selection
                    If SymbolRangeCell.Text <> "" Then
                        Try
                            ' Using the text as its own key makes a repeated symbol throw on Add.
                            ' The empty Catch drops it, so each symbol is pasted once.
                            colSymbolText.Add(SymbolRangeCell.Text, SymbolRangeCell.Text)
                        Catch ex As Exception

                        End Try
                    End If
                Next

                'Put Header Row, if necessary
                If RtdGlobal.bPositionLinkHeaders = True Then
                    For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                        ' Put the cell function in the current cell.
                        Worksheet.Cells(StartRow, StartCol + i).Formula = RtdGlobal.cPositionLinkColumns.Item(i + 1)
                        If RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Symbol" And _
                            RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Account" Then
                            Worksheet.Cells(StartRow, StartCol + i).HorizontalAlignment = XlHAlign.xlHAlignRight
                        End If
                    Next
                    StartRow = StartRow + 1
                End If

                ' Iterates in first-seen order of the de-duplicated symbols.
                For Each strSymbolName In colSymbolText
                    strSymbolText = strSymbolName

                    'Pick out strSym and strExch
                    Call RtdGlobal.GetSymAndExch(strSym, strExch, strSymbolText)

                    'Load strSym and strExch formatted
                    Call RtdGlobal.FormatSymAndExch(strSym, strExch)
                    'Get only items that are stocks or options.
                    If strExch = "*" Or strExch = "O" Or strExch = "X" Then
                        'Paste Data
                        Try

                            ' Builds the key the position map is looked up by: the formatted
                            ' symbol plus _E, _O or _X for codes "*", "O" and "X". For example,
                            ' IBM with "*" looks up "IBM_E".
                            Dim strExchSym As String
                            strExchSym = strSym

                            If strExch = "*" Then
                                strExchSym = strSym & "_E"
                            ElseIf strExch = "O" Then
                                strExchSym = strSym & "_O"
                            ElseIf strExch = "X" Then
                                strExchSym = strSym & "_X"
                            End If

                            Dim ColData As Collection
                            ' A key that is not in the map makes Item throw. The surrounding Catch
                            ' then skips the symbol, and StartRow stays put so no blank row is
                            ' left.
                            ColData = RtdGlobal.cPositionMap.Item(strExchSym)
                            ' One row per PositionData under the symbol, so a symbol held in three
                            ' accounts gives three rows.
                            For Each pd As PositionData In ColData
                                'Paste Cells
                                For k = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                                    If RtdGlobal.cPositionLinkColumns.Item(k + 1) = "Symbol" Then
                                        ' The Symbol column repeats the symbol as it was written
                                        ' in the source range, not the formatted one.
                                        Worksheet.Cells(StartRow, StartCol + k).Formula = strSymbolName
                                    ElseIf RtdGlobal.cPositionLinkColumns.Item(k + 1) = "Account" Then
                                        Worksheet.Cells(StartRow, StartCol + k).Formula = pd.strAcct
                                    Else
                                        Worksheet.Cells(StartRow, StartCol + k).Formula = PositionFormula(strSym, strExch, pd.strAcct, RtdGlobal.cPositionLinkColumns.Item(k + 1))
                                    End If
                                Next
                                ' StartRow advances per written row, so symbols with no positions
                                ' leave no gap.
                                StartRow = StartRow + 1
                            Next
                        Catch ex As Exception
                            ''Symbol doesn't exist in Position Map
                        End Try
                    End If
                Next
            End If



            'Get account only
            If RtdGlobal.strPositionLinkUseText = "Account Only" Then

                ' Same deferral again, recorded as "Account Only".
                If bGotAllPositions = False Then
                    'set the waiting state so paste ends up happening after position refresh
                    strWaitingState = "Account Only"
                    'call position server with new symbol
                    If RtdGlobal.bRegisteredForPositions = False Then
                        'Regiter with ELLEDOR Positions for current positions.
                        RtdGlobal.ELLEDORPosition.RegisterForPositions()
                        RtdGlobal.bRegisteredForPositions = True
                    Else
                        'we already have elledor positions, do nothing
                    End If
                    Exit Sub
                End If


                ' Accounts are upper-cased and used as their own keys, which both removes
                ' duplicates and gives a lookup table for the filter below.
                Worksheet.Range(RtdGlobal.strPositionLinkCellRange).Select()
                For Each AcctRangeCell As Microsoft.Office.Interop.Excel.Range In ExcelApp.Selection
                    If AcctRangeCell.Text <> "" Then
                        Try
                            colAcctText.Add(UCase(AcctRangeCell.Text), UCase(AcctRangeCell.Text))
                        Catch
                        End Try
                    End If
                Next

                'Put Header Row, if necessary
                If RtdGlobal.bPositionLinkHeaders = True Then
                    For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                        ' Put the cell function in the current cell.
                        Worksheet.Cells(StartRow, StartCol + i).Formula = RtdGlobal.cPositionLinkColumns.Item(i + 1)
                        If RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Symbol" And _
                            RtdGlobal.cPositionLinkColumns.Item(i + 1) <> "Account" Then
                            Worksheet.Cells(StartRow, StartCol + i).HorizontalAlignment = XlHAlign.xlHAlignRight
                        End If
                    Next
                    StartRow = StartRow + 1
                End If
                ' Walks the whole position map and keeps only entries whose account is in
                ' colAcctText.
                For Each CurrentPosition As Collection In RtdGlobal.cPositionMap
                    For Each PositionData As PositionData In CurrentPosition
                        strSymbolText = PositionData.strSymbol
                        If PositionData.strInstrument = "O" Then strSymbolText = PositionData.strSymbol & ".O"
                        Try
                            ' The indexer looks the position's account up by key. A missing key
                            ' throws, the Catch skips the position, and no row or gap is produced.
                            ' The text written out is the upper-cased stored form.
                            strAcctText = colAcctText(PositionData.strAcct)

                            For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                                If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                                    Worksheet.Cells(StartRow, StartCol + i).Formula = strSymbolText
                                ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                                    Worksheet.Cells(StartRow, StartCol + i).Formula = strAcctText
                                Else
                                    Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(PositionData.strSymbol, PositionData.strInstrument, strAcctText, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                                End If
                            Next
                            StartRow = StartRow + 1
                        Catch ex As Exception
                            'position doesn't exist

                        End Try
                    Next

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes one position row for a single symbol, instrument and account in one of four
    ''' placements set by the New Position settings. Insert-last and paste-last go directly below
    ''' the used range. Insert-custom and paste-custom go to a set cell. The insert variants push
    ''' existing rows down first; the paste variants overwrite. The checks run in the order shown,
    ''' so only the first True setting applies.
    ''' </summary>
    Public Sub OnNewPosition(ByVal strSymbol As String, ByVal strInst As String, ByVal strAcct As String)
        Dim i As Integer
        Dim RangeBelow As Microsoft.Office.Interop.Excel.Range
        Dim StartRow, StartCol As Integer
        Dim strSym As String

        Dim strParts() As String
        Dim strBeginCol As String
        Dim nLengthOfRange As Integer

        ' Every column of cPositionLinkColumns is filled, including Symbol and Account text, with
        ' no header row.
        If RtdGlobal.bNewPosSettingsInsertLast = True Then
            'get last filled cell in worksheet
            RangeBelow = Worksheet.UsedRange
            ' UsedRange.Address in A1 style is "$A$1:$D$20" for a multi-cell range or a single
            ' "$B$3".
            strBeginCol = RangeBelow.Address(, , XlReferenceStyle.xlA1, , )
            strParts = Split(strBeginCol, ":")
            nLengthOfRange = strParts.Length

            'Changes address if address was shifted to $a$a:$b$c rather than $a$a:b$c
            If nLengthOfRange >= 2 Then
                ' Splitting "$A$1:$D$20" on "$" gives "", "A", "1:", "D", "20". Items 1 and 4 form
                ' "$A$20", the used range's first column on its last row, so the new row starts
                ' one below it at row 21. A single-cell address keeps its own cell, so "$B$3"
                ' gives row 4.
                strParts = Split(strBeginCol, "$")
                strBeginCol = "$" & strParts.GetValue(1) & "$" & strParts.GetValue(4)
            End If

            StartRow = Worksheet.Range(strBeginCol).Row + 1
            StartCol = Worksheet.Range(strBeginCol).Column

            ' The row below the last used row is inserted, shifting existing content down. Any
            ' rows further down that sit outside the used range still move, and the new row is
            ' written into the space that opens.
            RangeBelow = Worksheet.Range(strBeginCol).EntireRow.Offset(1, 0)
            RangeBelow.Insert(Shift:=XlDirection.xlDown)

            For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                strSym = strSymbol

                ' Options show as symbol plus ".O" in the Symbol column, while formulas use the
                ' bare symbol and the instrument code.
                If strInst = "O" Then strSym = strSymbol & ".O"

                If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strSym
                ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strAcct
                Else
                    Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(strSymbol, strInst, strAcct, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                End If
            Next

        ElseIf RtdGlobal.bNewPosSettingsInsertCustom = True Then
            'insert row, drop down

            Dim rng As Microsoft.Office.Interop.Excel.Range
            ' The custom cell's whole row is inserted, so the new data takes that row and what was
            ' there moves one down. Reading Row and Column after the insert still gives the custom
            ' cell's address, now on the empty row.
            rng = Worksheet.Range(RtdGlobal.strNewPosSettingsCustomCell).EntireRow
            rng.Insert(Shift:=XlDirection.xlDown)
            StartRow = Worksheet.Range(RtdGlobal.strNewPosSettingsCustomCell).Row
            StartCol = Worksheet.Range(RtdGlobal.strNewPosSettingsCustomCell).Column

            For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                strSym = strSymbol
                If strInst = "O" Then strSym = strSymbol & ".O"

                If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strSym
                ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strAcct
                Else
                    Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(strSymbol, strInst, strAcct, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                End If
            Next

        ElseIf RtdGlobal.bNewPosSettingsPasteLast = True Then
            'get last filled cell in worksheet
            RangeBelow = Worksheet.UsedRange
            ' Same last-used-row calculation as insert-last. Here the row below is written
            ' directly without an insert, so anything already in it is overwritten.
            strBeginCol = RangeBelow.Address(, , XlReferenceStyle.xlA1, , )
            strParts = Split(strBeginCol, ":")
            nLengthOfRange = strParts.Length

            'Changes address if address was shifted to $a$a:$b$c rather than $a$a:b$c
            If nLengthOfRange >= 2 Then
                strParts = Split(strBeginCol, "$")
                strBeginCol = "$" & strParts.GetValue(1) & "$" & strParts.GetValue(4)
            End If

            StartRow = Worksheet.Range(strBeginCol).Row + 1
            StartCol = Worksheet.Range(strBeginCol).Column

            For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                strSym = strSymbol
                If strInst = "O" Then strSym = strSymbol & ".O"

                If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strSym
                ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strAcct
                Else
                    Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(strSymbol, strInst, strAcct, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                End If
            Next

        ElseIf RtdGlobal.bNewPosSettingsPasteCustom = True Then
            ' Writes straight onto the custom cell's row, overwriting what is there.
            StartRow = Worksheet.Range(RtdGlobal.strNewPosSettingsCustomCell).Row
            StartCol = Worksheet.Range(RtdGlobal.strNewPosSettingsCustomCell).Column

            For i = 0 To RtdGlobal.cPositionLinkColumns.Count - 1
                strSym = strSymbol

                If strInst = "O" Then strSym = strSymbol & ".O"

                If RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Symbol" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strSym
                ElseIf RtdGlobal.cPositionLinkColumns.Item(i + 1) = "Account" Then
                    Worksheet.Cells(StartRow, StartCol + i).Formula = strAcct
                Else
                    Worksheet.Cells(StartRow, StartCol + i).Formula = PositionFormula(strSymbol, strInst, strAcct, RtdGlobal.cPositionLinkColumns.Item(i + 1))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Called once positions have arrived. Clearing the state before the rerun lets
    ''' OnPositionLinkConnect set it again if it still has to wait. If bGotAllPositions is still
    ''' False at that point, the rerun registers no more and returns at once.
    ''' </summary>
    Public Sub OnGotLastPosition()
        If strWaitingState <> "" Then
            strWaitingState = ""
            OnPositionLinkConnect()
        End If
    End Sub

    ''' <summary>
    ''' Builds a Quote.Server RTD formula string for one field. The display name is turned into the
    ''' server's field name through QuoteRequested.
    ''' </summary>
    Function QuoteFormula(ByVal strFormattedSym As String, ByVal strFormattedExch As String, ByVal strType As String) As String
        Dim strSeparator As String
        ' Formula takes the English syntax, so the separator is a comma, followed by a space,
        ' whatever the regional list separator is.
        strSeparator = ", "

        ' The two separators in a row leave RTD's server argument empty. Example: this builds
        ' =RTD("Quote.Server", , "IBM", "*", "fLastPrice").
        QuoteFormula = "=RTD(""Quote.Server""" + strSeparator + strSeparator + _
            """" + strFormattedSym + """" + _
            strSeparator + _
            """" + strFormattedExch + """" + _
            strSeparator + _
            """" + QuoteRequested(strType) + """)"
    End Function

    ''' <summary>
    ''' Same shape as QuoteFormula but with an account argument, and "*" is sent as "E". For
    ''' example, ("IBM", "*", "ACCT1", "Pos") gives =RTD("Position.Server", , "IBM", "E", "ACCT1",
    ''' "nPos").
    ''' </summary>
    Function PositionFormula(ByVal strSymbol As String, ByVal strInst As String, ByVal strAccount As String, ByVal strType As String) As String
        Dim strSeparator As String
        strSeparator = ", "
        If strInst = "*" Then
            strInst = "E"
        End If
        PositionFormula = "=RTD(""Position.Server""" + strSeparator + strSeparator + _
            """" + strSymbol + """" + _
            strSeparator + _
            """" + strInst + """" + _
            strSeparator + _
            """" + strAccount + """" + _
            strSeparator + _
            """" + PositionRequested(strType) + """)"
    End Function


    ''' <summary>
    ''' Maps a column's display name to the field name Quote.Server is asked for. Names not listed
    ''' become "Invalid Field", which still yields a formula string.
    ''' </summary>
    Function QuoteRequested(ByVal strType As String) As String
        Select Case strType
            Case "Symbol" : QuoteRequested = "strSymbol"
            Case "Last Price" : QuoteRequested = "fLastPrice"
            Case "Bid Price" : QuoteRequested = "fBidPrice"
            Case "Ask Price" : QuoteRequested = "fAskPrice"
            Case "Change" : QuoteRequested = "fNetChange"
            Case "%Change" : QuoteRequested = "fPercentChange"
            Case "Last Size" : QuoteRequested = "nLastSize"
            Case "Bid Size" : QuoteRequested = "nBidSize"
            Case "Ask Size" : QuoteRequested = "nAskSize"
            Case "High" : QuoteRequested = "fHighPrice"
            Case "Low" : QuoteRequested = "fLowPrice"
            Case "Open" : QuoteRequested = "fOpenPrice"
            Case "Close" : QuoteRequested = "fClosePrice"
            Case "Volume" : QuoteRequested = "nCumVolume"
            Case "Avg Vol" : QuoteRequested = "nAvgVolume"
            Case "Ind High" : QuoteRequested = "fIndicatorHigh"
            Case "Ind Low" : QuoteRequested = "fIndicatorLow"
            Case "Imbalance" : QuoteRequested = "nMktImbalance"
            Case "52Wk High" : QuoteRequested = "f52WeekHigh"
            Case "52Wk Low" : QuoteRequested = "f52WeekLow"
            Case "EPS" : QuoteRequested = "fEPS"
            Case "PE" : QuoteRequested = "fPE"
            Case "ShrsOut" : QuoteRequested = "nSharesOutstanding"
            Case "Mkt Cap" : QuoteRequested = "fMarketCap"
            Case "Beta" : QuoteRequested = "fBeta"
            Case "ExDivDate" : QuoteRequested = "strExDivDate"
            Case "DivFreq" : QuoteRequested = "nDivFreq"
            Case "SpCode" : QuoteRequested = "nSpCode"
            Case "Cusip" : QuoteRequested = "strCusip"
            Case "DivAmt" : QuoteRequested = "fDivAmt"
            Case "VWAP" : QuoteRequested = "fVwap"
            Case "Last Time" : QuoteRequested = "strUpdateTime"
            Case Else : QuoteRequested = "Invalid Field"
        End Select
    End Function

    ''' <summary>
    ''' Maps a position column's display name to the field name Position.Server is asked for. With
    ''' no Case Else, an unlisted name returns Nothing, and the formula then ends with an empty
    ''' quoted field name.
    ''' </summary>
    Function PositionRequested(ByVal strType As String) As String
        Select Case strType
            Case "Symbol" : PositionRequested = "strSymbol"
            Case "Account" : PositionRequested = "strAcct"
            Case "Qty Bot" : PositionRequested = "nQtyBot"
            Case "Qty Sld" : PositionRequested = "nQtySld"
            Case "Pos" : PositionRequested = "nPos"
            Case "$Unreal" : PositionRequested = "fUnreal"
            Case "$Real" : PositionRequested = "fReal"
            Case "Trds" : PositionRequested = "nTrds"
            Case "$Bot" : PositionRequested = "fDollarsBot"
            Case "$Sld" : PositionRequested = "fDollarsSld"
            Case "$SldLong" : PositionRequested = "fDollarsSldLong"
            Case "$SldShort" : PositionRequested = "fDollarsSldShort"
            Case "QtySldLong" : PositionRequested = "nQtySldLong"
            Case "QtySldShort" : PositionRequested = "nQtySldShort"
            Case "$Total P/L" : PositionRequested = "fDollarsTotalPL"
            Case "Opg Pos" : PositionRequested = "nOpeningPosition"
            Case "Last Price" : PositionRequested = "fLastPrice"
            Case "Close Price" : PositionRequested = "fClosePrice"
            Case "Change" : PositionRequested = "fChange"
            Case "PosAvgPrc" : PositionRequested = "fPosAvgPrc"
            Case "OPP" : PositionRequested = "fOPP"
            Case "$CurNetLiq" : PositionRequested = "fCurNetLiq"

        End Select

    End Function

#Region "IExcelApplicationEvents Members"

    ''' <summary>
    ''' Keeps the stored workbook and sheet in step with whichever workbook the user switches to, so
    ''' later pastes go there.
    ''' </summary>
    Private Sub m_ExcelApp_WorkbookActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) _
    Handles m_ExcelApp.WorkbookActivate
        m_Workbook = Wb
        m_Worksheet = m_Workbook.ActiveSheet
    End Sub

    Private Sub m_ExcelApp_SheetActivate(ByVal Sheet As Object) _
    Handles m_ExcelApp.SheetActivate
        ' Every paste routine writes to Worksheet, so this keeps it pointing at the sheet the user
        ' is on. A chart sheet is no worksheet and leaves it on the last one.
        If TypeOf Sheet Is Microsoft.Office.Interop.Excel.Worksheet Then m_Worksheet = Sheet
    End Sub

    ''' <summary>
    ''' Fills a form's text box with the address the user just picked. Cell-range boxes take the
    ''' whole selection, such as "$A$1:$A$10"; paste-cell and custom-cell boxes take only the active
    ''' cell. Each flag is checked with its form name, the first match wins, and that flag is then
    ''' cleared.
    ''' </summary>
    Private Sub m_ExcelApp_SheetSelectionChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) _
    Handles m_ExcelApp.SheetSelectionChange

        If m_bQuoteLinkCellRangeFocus = True And m_strFormThatLostFocus = "formQuoteLink" Then
            RtdGlobal.formQuoteLink.textboxQuoteLinkCellRange.Text = m_ExcelApp.Selection.Address
            m_bQuoteLinkCellRangeFocus = False
        ElseIf m_bQuoteLinkPasteCellFocus = True And m_strFormThatLostFocus = "formQuoteLink" Then
            RtdGlobal.formQuoteLink.textboxQuoteLinkPasteCell.Text = m_ExcelApp.ActiveCell.Address
            m_bQuoteLinkPasteCellFocus = False
        ElseIf m_bPositionLinkCellRangeFocus = True And m_strFormThatLostFocus = "formPositionLink" Then
            RtdGlobal.formPositionLink.textboxPositionLinkCellRange.Text = m_ExcelApp.Selection.Address
            m_bPositionLinkCellRangeFocus = False
        ElseIf m_bPositionLinkPasteCellFocus = True And m_strFormThatLostFocus = "formPositionLink" Then
            RtdGlobal.formPositionLink.textboxPositionLinkPasteCell.Text = m_ExcelApp.ActiveCell.Address
            m_bPositionLinkPasteCellFocus = False
        ElseIf m_bNewPosSetingsCustomCellFocus = True And m_strFormThatLostFocus = "formNewPositionSettings" Then
            RtdGlobal.formNewPositionSettings.textboxCustomCell.Text = m_ExcelApp.ActiveCell.Address
            m_bNewPosSetingsCustomCellFocus = False
        End If

    End Sub

    ''' <summary>
    ''' Runs on every edit in any open sheet and turns dropped drag and drop text into RTD rows
    ''' written from the edited cell downward.
    ''' </summary>
    Private Sub m_ExcelApp_SheetChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) _
    Handles m_ExcelApp.SheetChange

        Dim ddInfo As New DragAndDropInfo()
        ' Every edit on any sheet is decoded as a drag and drop string. Symbols without accounts
        ' become quote rows, symbols with accounts become position rows, and anything else is left
        ' as is. The cell writes below raise SheetChange again and are decoded in turn. Cells of
        ' differing contents have no common text (Null), which decodes as empty.
        ddInfo.DecodeFixString(If(IsDBNull(Target.Text), "", CStr(Target.Text)))

        ' Symbols with no accounts are quote rows; the dropped cell itself becomes the first data
        ' row and is overwritten.
        If ddInfo.m_listSymb.Count > 0 AndAlso ddInfo.m_listAcct.Count = 0 Then

            Dim NewCol, col, NewRow As Integer
            Dim strSym, strExch, strSymbolText As String

            ' Change the cells
            NewRow = Target.Row
            NewCol = Target.Column

            'Puts Header Rows
            If RtdGlobal.bDragDropQuoteHeaders = True And (NewRow - 1) > 0 Then
                For col = 0 To RtdGlobal.cDragDropQuoteColumns.Count - 1
                    ' Target is reused as the write cursor. From here on it no longer refers to
                    ' the cell that was changed.
                    Target = Worksheet.Cells(NewRow - 1, NewCol + col)
                    ' Put the cell function in the current cell.
                    Target.Formula = RtdGlobal.cDragDropQuoteColumns.Item(col + 1)
                    If RtdGlobal.cDragDropQuoteColumns.Item(col + 1) <> "Symbol" Then
                        Target.HorizontalAlignment = XlHAlign.xlHAlignRight
                    End If
                Next
            End If

            ' Each decoded symbol gets one row below the last, for example three symbols dropped
            ' on C5 fill rows 5 to 7.
            For Each strSymbolText In ddInfo.m_listSymb

                'Pick out strSym and strExch
                Call RtdGlobal.GetSymAndExch(strSym, strExch, strSymbolText)

                'Load strSym and strExch formatted
                Call RtdGlobal.FormatSymAndExch(strSym, strExch)

                'Set formatted exchange for stock
                If strExch = "X" Then strExch = "*"

                For col = 0 To RtdGlobal.cDragDropQuoteColumns.Count - 1
                    ' Put the cell function in the current cell.
                    Target = Worksheet.Cells(NewRow, NewCol + col)
                    If RtdGlobal.cDragDropQuoteColumns.Item(col + 1) = "Symbol" Then
                        Target.Formula = strSymbolText
                    Else
                        Target.Formula = QuoteFormula(strSym, strExch, _
                                                  RtdGlobal.cDragDropQuoteColumns.Item(col + 1))
                    End If
                    ''Set the '(Last Time', '(ExDivDate', '(Cusip', to right align
                    If RtdGlobal.cDragDropQuoteColumns.Item(col + 1) = "Last Time" Or _
                    RtdGlobal.cDragDropQuoteColumns.Item(col + 1) = "ExDivDate" Or _
                    RtdGlobal.cDragDropQuoteColumns.Item(col + 1) = "Cusip" Then
                        Target.HorizontalAlignment = XlHAlign.xlHAlignRight
                    End If
                Next
                NewRow = NewRow + 1

            Next

        ElseIf ddInfo.m_listSymb.Count > 0 AndAlso ddInfo.m_listAcct.Count > 0 Then

            Dim NewCol, col, NewRow, i As Integer
            Dim strAcctText As String

            'Format Exchanges, Set 'E' for stocks, 'O' for options
            Dim strExchCode, strTradeSymbol As String
            Dim CurrentSym As String

            ' Change the cells
            NewRow = Target.Row
            NewCol = Target.Column

            'Puts Header Rows
            If RtdGlobal.bDragDropPositionHeaders And (NewRow - 1) > 0 Then
                For col = 0 To RtdGlobal.cDragDropPositionColumns.Count - 1
                    Target = Worksheet.Cells(NewRow - 1, NewCol + col)
                    ' Put the cell function in the current cell.
                    Target.Formula = RtdGlobal.cDragDropPositionColumns.Item(col + 1)
                    If RtdGlobal.cDragDropPositionColumns.Item(col + 1) <> "Symbol" And _
                        RtdGlobal.cDragDropPositionColumns.Item(col + 1) <> "Account" Then
                        Target.HorizontalAlignment = XlHAlign.xlHAlignRight
                    End If
                Next
            End If

            ' Accounts are paired with symbols by index. A symbol beyond the last account gets an
            ' empty account, for example 3 symbols and 1 account leave rows 2 and 3 with "".
            For i = 0 To ddInfo.m_listSymb.Count - 1
                'Get symbol
                strExchCode = "E"

                CurrentSym = ddInfo.m_listSymb.Item(i)
                strTradeSymbol = CurrentSym

                strAcctText = ""
                If ddInfo.m_listAcct.Count > i Then strAcctText = ddInfo.m_listAcct.Item(i)

                ' A ".O" suffix marks an option. "IBM.O" is sent as symbol "IBM" with code "O",
                ' and anything else is sent with code "E". The Symbol column keeps the text as
                ' dropped.
                If CurrentSym.EndsWith(".O") Then
                    strTradeSymbol = Replace(CurrentSym, ".O", "")
                    strExchCode = "O"
                End If

                For col = 0 To RtdGlobal.cDragDropPositionColumns.Count - 1
                    ' Put the cell function in the current cell.
                    Target = Worksheet.Cells(NewRow, NewCol + col)
                    If RtdGlobal.cDragDropPositionColumns.Item(col + 1) = "Symbol" Then
                        Target.Formula = CurrentSym
                    ElseIf RtdGlobal.cDragDropPositionColumns.Item(col + 1) = "Account" Then
                        Target.Formula = strAcctText
                    Else
                        Target.Formula = PositionFormula(strTradeSymbol, _
                                                     strExchCode, _
                                                     strAcctText, _
                                                     RtdGlobal.cDragDropPositionColumns.Item(col + 1))
                    End If
                Next
                NewRow = NewRow + 1
            Next

        End If

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Used by the menu, throttle and paste routines instead of the field.
    ''' </summary>
    Public ReadOnly Property ExcelApp() As Microsoft.Office.Interop.Excel.Application
        Get
            Return m_ExcelApp
        End Get
    End Property
    ''' <summary>
    ''' The target of every cell write in this class. It changes only through the activation events.
    ''' </summary>
    Public ReadOnly Property Worksheet() As Microsoft.Office.Interop.Excel.Worksheet
        Get
            Return m_Worksheet
        End Get
    End Property
    ''' <summary>
    ''' Set by a settings form together with one of the focus flags below.
    ''' </summary>
    Public Property strFormThatLostFocus() As String
        Set(ByVal Value As String)
            m_strFormThatLostFocus = Value
        End Set
        Get
            Return m_strFormThatLostFocus
        End Get
    End Property
    ''' <summary>
    ''' Read and written internally through this property as well as from outside, so both see one
    ''' value.
    ''' </summary>
    Public Property strWaitingState() As String
        Set(ByVal Value As String)
            m_strWaitingState = Value
        End Set
        Get
            Return m_strWaitingState
        End Get
    End Property
    ''' <summary>
    ''' Set True by the quote link form when its cell-range box wants the next selection.
    ''' </summary>
    Public Property bQuoteLinkCellRangeFocus() As Boolean
        Set(ByVal Value As Boolean)
            m_bQuoteLinkCellRangeFocus = Value
        End Set
        Get
            Return m_bQuoteLinkCellRangeFocus
        End Get
    End Property
    Public Property bQuoteLinkPasteCellFocus() As Boolean
        Set(ByVal Value As Boolean)
            m_bQuoteLinkPasteCellFocus = Value
        End Set
        Get
            Return m_bQuoteLinkPasteCellFocus
        End Get
    End Property
    Public Property bPositionLinkCellRangeFocus() As Boolean
        Set(ByVal Value As Boolean)
            m_bPositionLinkCellRangeFocus = Value
        End Set
        Get
            Return m_bPositionLinkCellRangeFocus
        End Get
    End Property
    Public Property bPositionLinkPasteCellFocus() As Boolean
        Set(ByVal Value As Boolean)
            m_bPositionLinkPasteCellFocus = Value
        End Set
        Get
            Return m_bPositionLinkPasteCellFocus
        End Get
    End Property
    ''' <summary>
    ''' Set True when the New Position settings custom-cell box wants the next active cell.
    ''' </summary>
    Public Property bNewPosSetingsCustomCellFocus() As Boolean
        Set(ByVal Value As Boolean)
            m_bNewPosSetingsCustomCellFocus = Value
        End Set
        Get
            Return m_bNewPosSetingsCustomCellFocus
        End Get
    End Property
    ''' <summary>
    ''' Read by OnPositionLinkConnect to decide whether to paste or defer; it is False from
    ''' construction until set through here.
    ''' </summary>
    Public Property bGotAllPositions() As Boolean
        Set(ByVal Value As Boolean)
            m_bGotAllPositions = Value
        End Set
        Get
            Return m_bGotAllPositions
        End Get
    End Property
#End Region

End Class

End Namespace
