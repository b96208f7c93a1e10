' A dialog for setting up a quote link in Excel. It lets the user pick quote columns, choose
' whether to include headers, and give the symbol cell range and the paste cell on the active
' worksheet. On open it checks the columns already held in the shared cQuoteLinkColumns collection
' and fills both address boxes from Excel's current selection and active cell. Connect checks both
' addresses against the worksheet, rewrites the shared quote-link globals and closes the form. The
' focus and activation handlers keep flags on ExcelHandle saying which address box owns focus, so
' that focus moving out to Excel does not clear them.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Namespace TaldeDex
<GuidAttribute("D981C8D7-CEB6-418D-BF66-61558AA8D325"), _
ProgId("TaldeDex.QuoteLink")> _
Public Class QuoteLink
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True only by Connect, after both addresses are valid and the settings are stored, so
    ''' it marks a close through Connect rather than Cancel.
    ''' </summary>
    Private bCallExcelOnConnect As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitFormComponents()

    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        'remove the current form so ctrl-alt F8 is re-enabled
        cCurrentForms.Remove("formQuoteLink")
    End Sub

    Private Sub InitFormComponents()
        Dim i As Integer
        Dim strHeader As String
        Dim strValue As String
        For i = 0 To listboxQuoteLinkColumns.Items.Count - 1
            strHeader = listboxQuoteLinkColumns.Items(i)
            ' Lookup succeeds only when the header is a key in the stored collection, so reopening
            ' the form shows the previous choice of columns.
            If RtdGlobal.Lookup(cQuoteLinkColumns, strHeader, strValue) Then
                listboxQuoteLinkColumns.SetItemCheckState(i, CheckState.Checked)
            End If
        Next i

        If bQuoteLinkHeaders Then
            checkQuoteLinkHeaders.Checked = True
        End If

        Dim RangePoint As Excel.Range
        ' Selection is read as a Range, and Address with default arguments gives an absolute A1
        ' reference such as "$B$2:$B$9".
        RangePoint = ExcelHandle.ExcelApp.Selection
        textboxQuoteLinkCellRange.Text = RangePoint.Address(, , Excel.XlReferenceStyle.xlA1)
        textboxQuoteLinkPasteCell.Text = ExcelHandle.ExcelApp.ActiveCell.Address(, , Excel.XlReferenceStyle.xlA1)

    End Sub

    Private Sub buttonSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSelectAll.Click

        Dim i As Integer
        For i = 0 To listboxQuoteLinkColumns.Items.Count - 1
            listboxQuoteLinkColumns.SetItemCheckState(i, CheckState.Checked)
        Next i

    End Sub

    Private Sub buttonClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClearAll.Click

        Dim i As Integer
        For i = 0 To listboxQuoteLinkColumns.Items.Count - 1
            listboxQuoteLinkColumns.SetItemCheckState(i, CheckState.Unchecked)
        Next i

    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click

        Me.Close()

    End Sub

    Private Sub buttonConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonConnect.Click

        'do some validation
        'make sure the cell range and insert cell exist
        Dim RangeCheck As Excel.Range
        Try
            ' Range throws on text that is not a valid address. The catch shows a message and
            ' exits with nothing saved and the form still open.
            RangeCheck = ExcelHandle.Worksheet.Range(textboxQuoteLinkCellRange.Text)
        Catch
            MsgBox("The cell range you have entered for the location" & vbCrLf & _
            "of the symbol information is invalid.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        Try
            RangeCheck = ExcelHandle.Worksheet.Range(textboxQuoteLinkPasteCell.Text)
        Catch
            MsgBox("The cell you have entered for the insertion point" & vbCrLf & _
            "of the quote data is invalid.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        'get the data from the form and put it in the 
        'public variables in RtdGlobal.bas
        cQuoteLinkColumns = Nothing
        ' A fresh collection is built from the checked items only, each keyed by its own header
        ' text so InitFormComponents can find it later. Collection keys must be unique.
        cQuoteLinkColumns = New Microsoft.VisualBasic.Collection
        Dim strHeader As String
        Dim i As Integer
        For i = 0 To listboxQuoteLinkColumns.CheckedItems.Count - 1
            strHeader = listboxQuoteLinkColumns.CheckedItems(i)
            cQuoteLinkColumns.Add(strHeader, strHeader)
        Next i

        bQuoteLinkHeaders = checkQuoteLinkHeaders.Checked
        strQuoteLinkCellRange = textboxQuoteLinkCellRange.Text
        strQuoteLinkPasteCell = textboxQuoteLinkPasteCell.Text
        ' The form is about to close, so neither address box will keep focus.
        ExcelHandle.bQuoteLinkCellRangeFocus = False
        ExcelHandle.bQuoteLinkPasteCellFocus = False

        bCallExcelOnConnect = True
        Me.Close()

    End Sub

    Private Sub textboxQuoteLinkCellRange_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxQuoteLinkCellRange.GotFocus
        ExcelHandle.bQuoteLinkCellRangeFocus = True
    End Sub

    Private Sub textboxQuoteLinkCellRange_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxQuoteLinkCellRange.LostFocus
        ' When strFormThatLostFocus names this form, focus left the form itself, for example for
        ' Excel, so the flag is kept.
        If Not ExcelHandle.strFormThatLostFocus = "formQuoteLink" Then
            ExcelHandle.bQuoteLinkCellRangeFocus = False
        End If
    End Sub

    Private Sub textboxQuoteLinkPasteCell_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxQuoteLinkPasteCell.GotFocus
        ExcelHandle.bQuoteLinkPasteCellFocus = True
    End Sub

    Private Sub textboxQuoteLinkPasteCell_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxQuoteLinkPasteCell.LostFocus
        If Not ExcelHandle.strFormThatLostFocus = "formQuoteLink" Then
            ExcelHandle.bQuoteLinkPasteCellFocus = False
        End If
    End Sub

    Private Sub QuoteLink_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ExcelHandle.strFormThatLostFocus = "formQuoteLink"
    End Sub

    Private Sub QuoteLink_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Cleared on activation so that later focus moves inside the form clear the flags
        ' normally.
        ExcelHandle.strFormThatLostFocus = ""
    End Sub

    Private Sub QuoteLink_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
