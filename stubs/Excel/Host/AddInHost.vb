' Stand-in for Excel's add-in loading: creates the application object, loads the add-in
' assembly, creates its classes by their ProgId attribute (as CreateObject would through COM) and
' drives IDTExtensibility2 at start and at shutdown.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Extensibility
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelStandIn

    Public Class AddInHost

        Private m_App As New Excel.Application
        Private m_AddInAsm As [Assembly]
        Private m_CommandBars As BarNode
        Private m_Connect As IDTExtensibility2
        Private m_Custom As Array = New Object() {}

        Public Sub New(ByVal strAddInPath As String)
            m_AddInAsm = [Assembly].LoadFrom(strAddInPath)
            ' The add-in's command-bar interfaces are its own embedded types, found here by name.
            m_CommandBars = BarNode.NewCommandBars()
            m_App.CommandBars = m_CommandBars.Proxy(m_AddInAsm.GetType("Microsoft.Office.Core._CommandBars", True))
            m_App.ProgIdFactory = AddressOf CreateObject
        End Sub

        Public ReadOnly Property Application As Excel.Application
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property CommandBars As BarNode
            Get
                Return m_CommandBars
            End Get
        End Property

        Public ReadOnly Property MenuBar As BarNode
            Get
                Return m_CommandBars.Item("Worksheet Menu Bar")
            End Get
        End Property

        Public Function CreateObject(ByVal strProgId As String) As Object
            For Each t As Type In m_AddInAsm.GetTypes()
                Dim a As ProgIdAttribute = t.GetCustomAttribute(Of ProgIdAttribute)()
                If a IsNot Nothing AndAlso String.Equals(a.Value, strProgId, StringComparison.OrdinalIgnoreCase) Then
                    Return Activator.CreateInstance(t)
                End If
            Next
            Throw New COMException("Cannot create object " & strProgId)
        End Function

        ''' <summary>
        ''' Connects the add-in as Excel does when it starts with the add-in registered to load.
        ''' </summary>
        Public Sub Start(ByVal strProgId As String)
            m_Connect = CType(CreateObject(strProgId), IDTExtensibility2)
            m_Connect.OnConnection(m_App, ext_ConnectMode.ext_cm_Startup, Nothing, m_Custom)
            m_Connect.OnStartupComplete(m_Custom)
        End Sub

        Public Sub Shutdown()
            If m_Connect Is Nothing Then Return
            m_Connect.OnBeginShutdown(m_Custom)
            m_App.CloseRtdServers()
            m_Connect.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, m_Custom)
            m_Connect = Nothing
        End Sub

    End Class

End Namespace
