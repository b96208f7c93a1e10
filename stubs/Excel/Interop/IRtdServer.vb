' Stand-in for Excel's RTD interfaces: the server an =RTD() formula reaches, and the callback
' the server uses to tell the host that new values wait.
Namespace Microsoft.Office.Interop.Excel

    Public Interface IRTDUpdateEvent
        Sub UpdateNotify()
    End Interface

    Public Interface IRtdServer
        Function ServerStart(ByVal CallbackObject As IRTDUpdateEvent) As Integer
        Function ConnectData(ByVal TopicID As Integer, ByRef Strings As System.Array, ByRef GetNewValues As Boolean) As Object
        Function RefreshData(ByRef TopicCount As Integer) As System.Array
        Sub DisconnectData(ByVal TopicID As Integer)
        Function Heartbeat() As Integer
        Sub ServerTerminate()
    End Interface

    ''' <summary>
    ''' Application.RTD: the shortest time in milliseconds between two RTD refreshes.
    ''' </summary>
    Public Class RTD
        Public Property ThrottleInterval As Integer = 2000
    End Class

End Namespace
