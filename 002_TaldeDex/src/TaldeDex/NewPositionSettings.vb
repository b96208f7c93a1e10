' A settings dialog for new positions that chooses insert or paste, each either at the "last"
' place or at a custom cell the user types. On construction it reads four flags and a cell address
' from RtdGlobal to preset the radio buttons and textbox. OK checks a custom address by asking the
' active worksheet for that range, then writes all five values back. The focus and activation
' handlers share a focus flag and the name of the deactivated form on RtdGlobal.ExcelHandle.
' Closing drops the form's entry from RtdGlobal.cCurrentForms.
Imports Microsoft.Office.Interop

Namespace TaldeDex
<System.Runtime.InteropServices.ProgId("TaldeDex.NewPositionSettings")> _
<System.Runtime.InteropServices.Guid("DCB58B88-2CC6-4FAE-BE82-FDA14E45D945")> _
Public Class NewPositionSettings

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitFormComponents()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)

        ' Removes this form's entry under the same name the Deactivate handler records.
        RtdGlobal.cCurrentForms.Remove("formNewPositionSettings")
    End Sub

    Sub InitFormComponents()

        ' Only the first true flag is used; if none is true, no radio is checked here and the
        ' textbox keeps its designer state.
        If RtdGlobal.bNewPosSettingsInsertLast Then
            radioInsertLast.Checked = True
            textboxCustomCell.Enabled = False
        ElseIf RtdGlobal.bNewPosSettingsInsertCustom Then
            radioInsertCustom.Checked = True
            textboxCustomCell.Enabled = True
        ElseIf RtdGlobal.bNewPosSettingsPasteLast Then
            radioPasteLast.Checked = True
            textboxCustomCell.Enabled = False
        ElseIf RtdGlobal.bNewPosSettingsPasteCustom Then
            radioPasteCustom.Checked = True
            textboxCustomCell.Enabled = True
        End If

        ' The saved address is loaded even when the box is disabled, so it survives switching
        ' between options.
        textboxCustomCell.Text = RtdGlobal.strNewPosSettingsCustomCell

    End Sub

    Private Sub radioInsertCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioInsertCustom.Click
        textboxCustomCell.Enabled = True
    End Sub

    Private Sub radioInsertLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioInsertLast.Click
        textboxCustomCell.Enabled = False
    End Sub

    Private Sub radioPasteCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioPasteCustom.Click
        textboxCustomCell.Enabled = True
    End Sub

    Private Sub radioPasteLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioPasteLast.Click
        textboxCustomCell.Enabled = False
    End Sub


    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    Private Sub buttonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOk.Click

        ' The address is only checked for custom options; for "last" options the text is still
        ' saved as typed.
        If radioInsertCustom.Checked Or radioPasteCustom.Checked Then
            If textboxCustomCell.Text = "" Then
                MsgBox("You must enter a custom cell.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Try
                ' The range is thrown away; a string Excel cannot read as an address makes Range
                ' throw, which rejects the input.
                Dim rCustomCheck As Excel.Range = RtdGlobal.ExcelHandle.Worksheet.Range(textboxCustomCell.Text)
            Catch ex As Exception
                MsgBox("The custom cell you have entered is not valid.", MsgBoxStyle.Exclamation)
                textboxCustomCell.Focus()
                textboxCustomCell.SelectAll()
                Exit Sub
            End Try
        End If

        ' Each flag copies its own radio's state.
        RtdGlobal.bNewPosSettingsInsertLast = radioInsertLast.Checked
        RtdGlobal.bNewPosSettingsInsertCustom = radioInsertCustom.Checked
        RtdGlobal.bNewPosSettingsPasteLast = radioPasteLast.Checked
        RtdGlobal.bNewPosSettingsPasteCustom = radioPasteCustom.Checked
        RtdGlobal.strNewPosSettingsCustomCell = textboxCustomCell.Text

        Me.Close()

    End Sub

    Private Sub textboxCustomCell_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textboxCustomCell.GotFocus
        RtdGlobal.ExcelHandle.bNewPosSetingsCustomCellFocus = True
    End Sub

    Private Sub textboxCustomCell_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textboxCustomCell.LostFocus
        ' If focus left because this whole form was deactivated, the flag stays set, so
        ' ExcelHandle still treats the custom cell box as focused.
        If RtdGlobal.ExcelHandle.strFormThatLostFocus <> "formNewPositionSettings" Then
            RtdGlobal.ExcelHandle.bNewPosSetingsCustomCellFocus = False
        End If
    End Sub

    Private Sub NewPositionSettings_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Clearing this on activation lets a later in-form focus change clear the flag.
        RtdGlobal.ExcelHandle.strFormThatLostFocus = ""
    End Sub

    Private Sub NewPositionSettings_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        RtdGlobal.ExcelHandle.strFormThatLostFocus = "formNewPositionSettings"
    End Sub

    Private Sub NewPositionSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
