' Stand-in for Excel's start: opens the host window with the add-in TaldeDex.dll beside this
' program, connected by its ProgId TaldeDex.Connect.
Imports System.IO

Namespace ExcelStandIn

    Module Program

        Sub Main()
            Dim strAddIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaldeDex.dll")
            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.Run(New HostForm(New AddInHost(strAddIn), "TaldeDex.Connect"))
        End Sub

    End Module

End Namespace
