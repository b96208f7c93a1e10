' A dialog for editing the Excel RTD throttle interval. The constructor fills the textbox with the
' running Excel application's current value. OK and Apply both check the text and pass it to
' ExcelHandle.SetRTDThrottleInterval, and Default sends 200. Closing the form removes its
' "formSettings" entry from cCurrentForms.
Namespace TaldeDex
Public Class Settings

    Public Sub New()
        InitializeComponent()
        InitFormComponents()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        cCurrentForms.Remove("formSettings")
    End Sub

    Public Sub InitFormComponents()
        Dim throttleInterval As Integer

        ' Reads the live value from Excel, so the box shows the interval Excel is using right now.
        throttleInterval = ExcelHandle.ExcelApp.RTD.ThrottleInterval
        textboxThrottle.Text = throttleInterval
    End Sub

    Private Sub buttonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        Dim throttleInterval As Integer

        If Not IsNumeric(textboxThrottle.Text) Then
            MsgBox("You must enter a valid number for the RTD Throttle Interval.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' CInt rounds fractional text, so "2.6" becomes 3 before the range check.
        throttleInterval = CInt(textboxThrottle.Text)
        ' Zero is accepted; only negative values are rejected.
        If throttleInterval < 0 Then
            MsgBox("You must enter a non-negative number for the RTD Throttle Interval.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ExcelHandle.SetRTDThrottleInterval(throttleInterval)
        ' The dialog closes only after both checks have passed and the value is sent.
        Me.Close()
    End Sub

    Private Sub buttonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonApply.Click
        Dim throttleInterval As Integer

        If Not IsNumeric(textboxThrottle.Text) Then
            MsgBox("You must enter a valid number for the RTD Throttle Interval.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        throttleInterval = CInt(textboxThrottle.Text)
        If throttleInterval < 0 Then
            MsgBox("You must enter a non-negative number for the RTD Throttle Interval.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Apply sets the same value as OK but keeps the dialog open.
        ExcelHandle.SetRTDThrottleInterval(throttleInterval)
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    Private Sub buttonDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDefault.Click
        ' Default skips validation because the value is fixed, and it updates the box and Excel
        ' together.
        textboxThrottle.Text = "200"
        ExcelHandle.SetRTDThrottleInterval(200)
    End Sub
End Class
End Namespace
