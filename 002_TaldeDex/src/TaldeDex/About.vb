' Dialog that closes when OK is clicked and, once closed, removes its "formAbout" key from
' RtdGlobal.cCurrentForms.
Namespace TaldeDex
<Global.System.Runtime.InteropServices.ProgId("TaldeDex.About"), Global.System.Runtime.InteropServices.Guid("FAFA1CA2-90BF-4584-BDC8-706C2DC90066")> _
Partial Public Class About

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' The key must match the one this form was registered under.
        RtdGlobal.cCurrentForms.Remove("formAbout")
    End Sub

    Private Sub buttonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        Me.Close()
    End Sub
End Class
End Namespace
