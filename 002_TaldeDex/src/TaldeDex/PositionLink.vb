' A Windows Forms dialog that gathers settings for linking position data into the Excel worksheet
' and keeps them in shared RtdGlobal fields. The constructor fills the controls from those fields
' and from Excel's current selection and active cell. Connect checks both cell addresses against
' the worksheet, saves the checked columns and options back to RtdGlobal, sets a flag and closes.
' A single NewPositionSettings window is opened or reactivated through the RtdGlobal.cCurrentForms
' collection under a string key, and it is closed along with this form. Focus and activation
' handlers record in ExcelHandle which address textbox has focus and whether this form was the
' last one deactivated.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaldeDex
<System.Runtime.InteropServices.ProgIdAttribute("TaldeDex.PositionLink"), System.Runtime.InteropServices.GuidAttribute("FA0744CE-1FD0-4387-8ED0-3306133DE485")> Public Class PositionLink

    ''' <summary>
    ''' InitFormComponents reads the listbox and combobox items that InitializeComponent creates, so
    ''' it must run after that call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitFormComponents()

    End Sub

#Region " CODE FOR INITIALIZING THE FORM COMPONENTS "

    Private Sub InitFormComponents()
        Dim i As Integer
        Dim strColumnNum As String
        Dim strColumnName As String

        For i = 0 To listboxPositionLinkColumns.Items.Count - 1
            strColumnName = listboxPositionLinkColumns.Items.Item(i)
            ' An item is checked only when its name is a key in cPositionLinkColumns, the
            ' collection that the last Connect filled, so earlier choices show again.
            If RtdGlobal.Lookup(RtdGlobal.cPositionLinkColumns, strColumnName, strColumnNum) Then
                listboxPositionLinkColumns.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
            End If
        Next i

        Dim CellRange As Excel.Range
        ' The address uses Excel's default absolute style, so selecting A2:A10 shows "$A$2:$A$10".
        CellRange = RtdGlobal.ExcelHandle.ExcelApp.Selection
        textboxPositionLinkCellRange.Text = CellRange.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)

        textboxPositionLinkPasteCell.Text = RtdGlobal.ExcelHandle.ExcelApp.ActiveCell.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)

        If RtdGlobal.bPositionLinkHeaders = True Then
            checkPositionLinkHeaders.Checked = True
        End If

        If RtdGlobal.bPositionLinkAddNew = True Then
            checkPositionLinkAddNew.Checked = True
        End If

        ' The saved text is whatever the combobox showed at the last Connect, so these literals
        ' must match the item texts; empty or unknown text falls back to item 0.
        Select Case RtdGlobal.strPositionLinkUseText
            Case "Symbol & Account"
                comboboxPositionLinkUse.Text = comboboxPositionLinkUse.Items(0)
            Case "Symbol Only"
                comboboxPositionLinkUse.Text = comboboxPositionLinkUse.Items(1)
            Case "Account Only"
                comboboxPositionLinkUse.Text = comboboxPositionLinkUse.Items(2)
            Case Else 'default is symbol and account
                comboboxPositionLinkUse.Text = comboboxPositionLinkUse.Items(0)
        End Select

        ' Uses the same checked and enabled states as the radio click handlers, so the form opens
        ' in the mode the user last saved.
        If RtdGlobal.bPositionLinkGetAll = True Then
            radioPositionLinkGetAll.Checked = True
            radioPositionLinkGetSpecific.Checked = False
            comboboxPositionLinkUse.Enabled = False
            textboxPositionLinkCellRange.Enabled = False
        Else
            radioPositionLinkGetAll.Checked = False
            radioPositionLinkGetSpecific.Checked = True
            comboboxPositionLinkUse.Enabled = True
            textboxPositionLinkCellRange.Enabled = True
        End If

    End Sub

#End Region

#Region " EVENT HANDLING CODE FOR POSITIONLINK CONTROLS "

    'Select all items in the listbox
    Private Sub buttonSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSelectAll.Click

        Dim i As Integer

        For i = 0 To listboxPositionLinkColumns.Items.Count - 1
            listboxPositionLinkColumns.SetItemCheckState(i, System.Windows.Forms.CheckState.Checked)
        Next i

    End Sub

    'Uncheck all items in listbox
    Private Sub buttonClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClearAll.Click

        Dim i As Integer

        For i = 0 To listboxPositionLinkColumns.Items.Count - 1
            listboxPositionLinkColumns.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
        Next i

    End Sub

    'Close form on click
    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets both radios and the enabled states directly, so the range textbox and the use combobox
    ''' can be edited only in the specific mode.
    ''' </summary>
    Private Sub radioPositionLinkGetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioPositionLinkGetAll.Click

        radioPositionLinkGetAll.Checked = True
        radioPositionLinkGetSpecific.Checked = False
        comboboxPositionLinkUse.Enabled = False
        textboxPositionLinkCellRange.Enabled = False

    End Sub

    Private Sub radioPositionLinkGetSpecific_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioPositionLinkGetSpecific.Click

        radioPositionLinkGetAll.Checked = False
        radioPositionLinkGetSpecific.Checked = True
        comboboxPositionLinkUse.Enabled = True
        textboxPositionLinkCellRange.Enabled = True

    End Sub

    'EVENTS FIRED FROM SELECTION OF SETTINGS DIALOG
    Private Sub buttonSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSettings.Click

        ' If the settings window is already registered, it is brought forward instead of opening a
        ' second copy; otherwise it is created and registered under the same key that OnClosed and
        ' the Closing handler look up.
        If RtdGlobal.Lookup(RtdGlobal.cCurrentForms, "formNewPositionSettings", RtdGlobal.formNewPositionSettings) Then
            RtdGlobal.formNewPositionSettings.Activate()
        Else
            RtdGlobal.formNewPositionSettings = New NewPositionSettings()
            RtdGlobal.cCurrentForms.Add(RtdGlobal.formNewPositionSettings, "formNewPositionSettings")
            RtdGlobal.formNewPositionSettings.StartPosition = FormStartPosition.CenterScreen
            RtdGlobal.formNewPositionSettings.Show()
        End If

    End Sub

    'Called from onClosed...
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        ' Closes the registered settings window along with this one and removes this form's
        ' "formPositionLink" key from cCurrentForms.
        If RtdGlobal.Lookup(RtdGlobal.cCurrentForms, "formNewPositionSettings", RtdGlobal.formNewPositionSettings) Then
            RtdGlobal.formNewPositionSettings.Close()
        End If
        RtdGlobal.cCurrentForms.Remove("formPositionLink")
    End Sub

    'EVENT RESPONSE CODE
    Private bCallExcelOnConnect As Boolean = False 'if true calls excel after close

    'On connect we need to setup the parameters so ecel can get back and set the cbi symbols
    Private Sub buttonConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonConnect.Click

        Dim i As Integer
        Dim strcolumnname As String

        ' Range() throws on text Excel cannot parse as an address, such as "A1:"; the message is
        ' shown and the handler returns before any RtdGlobal setting is touched.
        Try
            Dim SelectedRange As Excel.Range = RtdGlobal.ExcelHandle.Worksheet.Range(textboxPositionLinkCellRange.Text)
        Catch ex As Exception
            MsgBox("The cell range you have entered for the location" & _
            vbCrLf & "of the symbol/account information is invalid.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Try
            ' Same check for the paste cell; both checks pass before the saved settings are
            ' replaced.
            Dim SelectedRange As Excel.Range = RtdGlobal.ExcelHandle.Worksheet.Range(textboxPositionLinkPasteCell.Text)
        Catch ex As Exception
            MsgBox("The cell you have entered for the insertion point" & _
             vbCrLf & "of the position data is invalid.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' The old collection is discarded and rebuilt from the checked items; each column name
        ' serves as both value and key, which is what InitFormComponents looks up.
        RtdGlobal.cPositionLinkColumns = Nothing
        RtdGlobal.cPositionLinkColumns = New Microsoft.VisualBasic.Collection()

        For i = 0 To listboxPositionLinkColumns.CheckedItems.Count - 1
            strcolumnname = listboxPositionLinkColumns.CheckedItems.Item(i)
            RtdGlobal.cPositionLinkColumns.Add(strcolumnname, strcolumnname)
        Next i

        ' These values are written before Close, so they stay saved even if the Closing handler
        ' then cancels the close.
        RtdGlobal.bPositionLinkHeaders = checkPositionLinkHeaders.Checked
        RtdGlobal.bPositionLinkAddNew = checkPositionLinkAddNew.Checked
        RtdGlobal.bPositionLinkGetAll = radioPositionLinkGetAll.Checked
        RtdGlobal.strPositionLinkUseText = comboboxPositionLinkUse.Text
        RtdGlobal.strPositionLinkCellRange = textboxPositionLinkCellRange.Text
        RtdGlobal.strPositionLinkPasteCell = textboxPositionLinkPasteCell.Text

        'At this point we need to call a routine in excel to process
        bCallExcelOnConnect = True

        ' Close raises the Closing handler, which may keep the form open while the settings window
        ' is registered.
        Me.Close()
    End Sub

    'CANCEL THE CLOSE IF SETTINGS ARE OPEN
    Private Sub PositionLink_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim intAnswer As Integer

        ' Confirmation is asked only when a settings window is registered; answering No sets
        ' e.Cancel and both windows stay open, while Yes lets OnClosed close the settings window.
        If RtdGlobal.Lookup(RtdGlobal.cCurrentForms, "formNewPositionSettings", RtdGlobal.formNewPositionSettings) Then

            intAnswer = MsgBox("If you choose to proceed your 'New Position Settings' will not be saved." & vbCrLf & _
            "To save your settings click 'Save' in the 'New Position Settings' window." & vbCrLf & vbCrLf & _
            "Do you want to proceed?", MsgBoxStyle.YesNo)

            If intAnswer = MsgBoxResult.No Then
                e.Cancel = True 'we need to cancel.
            End If
        End If
    End Sub

    'Event handlers for getting and losing focus from paste range and find range textboxes
    Private Sub textboxPositionLinkCellRange_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxPositionLinkCellRange.GotFocus
        ' The flag in ExcelHandle marks the cell range box as having focus.
        RtdGlobal.ExcelHandle.bPositionLinkCellRangeFocus = True
    End Sub

    Private Sub textboxPositionLinkCellRange_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxPositionLinkCellRange.LostFocus
        ' The flag is cleared only when focus moves inside this form; if Deactivate has just
        ' recorded this form's name, the flag stays set.
        If RtdGlobal.ExcelHandle.strFormThatLostFocus <> "formPositionLink" Then
            RtdGlobal.ExcelHandle.bPositionLinkCellRangeFocus = False

        End If
    End Sub

    Private Sub textboxPositionLinkPasteCell_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxPositionLinkPasteCell.GotFocus
        ' The same focus tracking for the paste cell textbox.
        RtdGlobal.ExcelHandle.bPositionLinkPasteCellFocus = True
    End Sub

    Private Sub textboxPositionLinkPasteCell_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxPositionLinkPasteCell.LostFocus
        ' The same rule as the cell range box: the flag survives when the form itself was
        ' deactivated.
        If RtdGlobal.ExcelHandle.strFormThatLostFocus <> "formPositionLink" Then
            RtdGlobal.ExcelHandle.bPositionLinkPasteCellFocus = False
        End If
    End Sub

    Private Sub PositionLink_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Resets the marker so later LostFocus events within the form clear their flags.
        RtdGlobal.ExcelHandle.strFormThatLostFocus = ""

    End Sub

    Private Sub PositionLink_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        ' Records this form as deactivated, which the LostFocus handlers check before clearing
        ' their flags.
        RtdGlobal.ExcelHandle.strFormThatLostFocus = "formPositionLink"

    End Sub

#End Region

    ''' <summary>
    ''' Setup is done in the constructor through InitFormComponents, so Load has nothing left to do.
    ''' </summary>
    Private Sub PositionLink_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
