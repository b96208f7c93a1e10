' Dialog for choosing which quote and position columns, and which header flags, are kept in
' RtdGlobal's drag-and-drop settings. On construction, InitFormComponents reads the two global
' column collections and the two header flags into the checked listboxes and checkboxes. The
' select and clear buttons change only check states, so RtdGlobal is written only when OK rebuilds
' both collections from the checked items and copies the checkbox values. Cancel closes without
' writing. Activated and Deactivate set ExcelHandle.strFormThatLostFocus to empty or to this
' form's key.
Namespace TaldeDex
<Global.System.Runtime.InteropServices.ProgId("TaldeDex.DragDropSettings"), Global.System.Runtime.InteropServices.Guid("6346D549-FCAF-46D7-954E-B61B599DA082")> _
Partial Public Class DragDropSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Must run after InitializeComponent, because the listboxes and checkboxes it reads are
        ' created there.
        InitFormComponents()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' Same key that Deactivate writes into strFormThatLostFocus.
        RtdGlobal.cCurrentForms.Remove("formDragDropSettings")
    End Sub

    Sub InitFormComponents()
        Dim iIndex As Integer

        Dim strTemp, strColType As String
        Dim bFound As Boolean

        For iIndex = 0 To listboxDragDropQuoteColumns.Items.Count - 1
            strTemp = listboxDragDropQuoteColumns.Items(iIndex)
            ' Only the returned found flag is used; strColType receives Lookup's output but is
            ' never read.
            bFound = RtdGlobal.Lookup(RtdGlobal.cDragDropQuoteColumns, strTemp, strColType)
            If bFound Then
                ' Items whose text is not found keep their existing check state.
                Me.listboxDragDropQuoteColumns.SetItemCheckState(iIndex, CheckState.Checked)
            End If
        Next

        For iIndex = 0 To listboxDragDropPositionColumns.Items.Count - 1
            strTemp = listboxDragDropPositionColumns.Items(iIndex)
            bFound = RtdGlobal.Lookup(RtdGlobal.cDragDropPositionColumns, strTemp, strColType)
            If bFound Then
                Me.listboxDragDropPositionColumns.SetItemCheckState(iIndex, CheckState.Checked)
            End If
        Next

        ' Only a True flag changes a checkbox; a False flag leaves the checkbox state set in the
        ' designer.
        If RtdGlobal.bDragDropQuoteHeaders Then
            checkDragDropQuoteHeaders.Checked = True
        End If

        If RtdGlobal.bDragDropPositionHeaders Then
            checkDragDropPositionHeaders.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Changes only the on-screen checks; nothing reaches RtdGlobal until OK.
    ''' </summary>
    Private Sub buttonQuoteSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonQuoteSelectAll.Click

        Dim iIndex As Integer

        For iIndex = 0 To Me.listboxDragDropQuoteColumns.Items.Count - 1
            Me.listboxDragDropQuoteColumns.SetItemCheckState(iIndex, CheckState.Checked)
        Next

    End Sub

    Private Sub buttonQuoteClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonQuoteClearAll.Click

        Dim iIndex As Integer

        For iIndex = 0 To Me.listboxDragDropQuoteColumns.Items.Count - 1
            Me.listboxDragDropQuoteColumns.SetItemCheckState(iIndex, CheckState.Unchecked)
        Next

    End Sub

    Private Sub buttonPositionSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPositionSelectAll.Click

        Dim iIndex As Integer

        For iIndex = 0 To Me.listboxDragDropPositionColumns.Items.Count - 1
            Me.listboxDragDropPositionColumns.SetItemCheckState(iIndex, CheckState.Checked)
        Next

    End Sub

    Private Sub buttonPositionClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPositionClearAll.Click

        Dim iIndex As Integer

        For iIndex = 0 To Me.listboxDragDropPositionColumns.Items.Count - 1
            Me.listboxDragDropPositionColumns.SetItemCheckState(iIndex, CheckState.Unchecked)
        Next

    End Sub


    ''' <summary>
    ''' Edits are dropped because the globals are written only in buttonOk_Click.
    ''' </summary>
    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    Private Sub buttonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOk.Click
        Dim iIndex As Integer
        Dim strTemp As String

        ' A new Collection replaces the old one, so columns unchecked in the dialog are removed
        ' rather than kept.
        RtdGlobal.cDragDropQuoteColumns = Nothing
        RtdGlobal.cDragDropQuoteColumns = New Collection
        For iIndex = 0 To Me.listboxDragDropQuoteColumns.CheckedItems.Count - 1
            strTemp = Me.listboxDragDropQuoteColumns.CheckedItems(iIndex)

            ' The item text serves as both value and key, the same key that Lookup receives in
            ' InitFormComponents. Two list items with the same text would make Add throw, because
            ' Collection keys must be unique.
            RtdGlobal.cDragDropQuoteColumns.Add(strTemp, strTemp, , )
        Next

        RtdGlobal.cDragDropPositionColumns = Nothing
        RtdGlobal.cDragDropPositionColumns = New Collection
        For iIndex = 0 To Me.listboxDragDropPositionColumns.CheckedItems.Count - 1
            strTemp = Me.listboxDragDropPositionColumns.CheckedItems(iIndex)

            RtdGlobal.cDragDropPositionColumns.Add(strTemp, strTemp, , )
        Next

        ' Unlike InitFormComponents, this copies both True and False.
        RtdGlobal.bDragDropQuoteHeaders = checkDragDropQuoteHeaders.Checked
        RtdGlobal.bDragDropPositionHeaders = checkDragDropPositionHeaders.Checked

        Me.Close()
    End Sub

    Private Sub DragDropSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Clearing the marker while this form is active means no form is recorded as having lost
        ' focus.
        RtdGlobal.ExcelHandle.strFormThatLostFocus = ""
    End Sub

    Private Sub DragDropSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        RtdGlobal.ExcelHandle.strFormThatLostFocus = "formDragDropSettings"
    End Sub
End Class
End Namespace
