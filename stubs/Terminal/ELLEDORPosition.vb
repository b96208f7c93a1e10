' Stand-in for the terminal COM library's position object (ELLEDORPosition and its
' creatable class ELLEDORPositionClass): the positions come from the terminal stand-in's
' positions.txt (Terminal.vb) as XML events.
Imports System.Threading

Public Class ELLEDORPosition
    Implements ITerminalClient

#Region "Declarations"
    Public Event OnELLEDORPositionUpdateXML(ByRef bstrPosition As String)

    Private m_Context As SynchronizationContext = SynchronizationContext.Current
    ' The registration is the terminal session's, shared by every position object it serves.
    Private Shared m_Lock As New Object
    Private Shared m_bRegistered As Boolean = False
    Private Shared m_bSnapshotPending As Boolean = False
    ' The position records of the session's latest tick as XML, built once for every object.
    Private Shared m_cTickEvents As New List(Of String)
#End Region

    Public Sub New()
        Terminal.Attach(Me)
    End Sub

#Region "Registration"
    ''' <summary>
    ''' Sends every position as a snapshot, the last one marked last; after that each position
    ''' whose line changes or appears is sent as an update.
    ''' </summary>
    Public Sub RegisterForPositions()
        SyncLock m_Lock
            m_bRegistered = True
            m_bSnapshotPending = True
        End SyncLock
    End Sub

    Public Sub DeRegisterPositions()
        SyncLock m_Lock
            m_bRegistered = False
            m_bSnapshotPending = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' The position as positions.txt holds it now; with none, a record whose strings are Nothing.
    ''' </summary>
    Public Function GetPositionInfoStruct(ByVal bstrSym As String, ByVal bstrInstrument As String, ByVal bstrAcct As String) As structELLEDORPositionUpdate
        Dim strLine As String = Nothing
        If ReadPositions().TryGetValue(PositionKey(bstrSym, bstrInstrument, bstrAcct), strLine) Then
            Return MakeRecord(Of structELLEDORPositionUpdate)(strLine, Function(f) True)
        End If
        Return New structELLEDORPositionUpdate
    End Function
#End Region

#Region "Terminal"
    Friend Shared Sub OnSessionTick(ByVal cPositions As Dictionary(Of String, String), ByVal cChangedPositions As List(Of String))
        Dim cMessages As New List(Of String)
        Dim nIndex As Integer = 0

        SyncLock m_Lock
            If m_bSnapshotPending Then
                m_bSnapshotPending = False
                For Each strLine As String In cPositions.Values
                    nIndex = nIndex + 1
                    cMessages.Add(PositionMessage(strLine, 1, If(nIndex = cPositions.Count, 1, 0)))
                Next
            ElseIf m_bRegistered Then
                For Each strKey As String In cChangedPositions
                    cMessages.Add(PositionMessage(cPositions(strKey), 0, 0))
                Next
            End If
            m_cTickEvents = cMessages
        End SyncLock
    End Sub

    Private Sub OnTerminalTick() Implements ITerminalClient.OnTerminalTick
        For Each strXml As String In m_cTickEvents
            Deliver(m_Context, Sub() RaiseEvent OnELLEDORPositionUpdateXML(strXml))
        Next
    End Sub

    Private Shared Function PositionMessage(ByVal strLine As String, ByVal bMsgSnapShot As Integer, ByVal bLast As Integer) As String
        Dim Position As structELLEDORPositionUpdate = MakeRecord(Of structELLEDORPositionUpdate)(strLine, Function(f) True)
        Position.bMsgSnapShot = bMsgSnapShot
        Position.bLast = bLast
        Return ToXml(Position)
    End Function

    Private Sub OnTerminalShutdown() Implements ITerminalClient.OnTerminalShutdown
        DeRegisterPositions()
    End Sub
#End Region

End Class

Public Class ELLEDORPositionClass
    Inherits ELLEDORPosition
End Class
