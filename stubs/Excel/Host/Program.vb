' Stand-in for Excel's start: opens the host window with the add-in given on the command line
' (default: TaldeDex.dll beside this program, connected by its ProgId TaldeDex.Connect).
Imports System.IO

Namespace ExcelStandIn

    Module Program

        Sub Main(ByVal args() As String)
            Dim strAddIn As String = If(args.Length > 0, Path.GetFullPath(args(0)), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaldeDex.dll"))
            Dim strProgId As String = If(args.Length > 1, args(1), "TaldeDex.Connect")
            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.Run(New HostForm(New AddInHost(strAddIn), strProgId))
        End Sub

    End Module

End Namespace
