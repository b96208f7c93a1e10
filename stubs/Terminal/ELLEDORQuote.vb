' Stand-in for the terminal COM library's quote object (ELLEDORQuote and its creatable
' class ELLEDORQuoteClass): symbols registered here get their quotes from the terminal stand-in's
' quotes.txt (Terminal.vb) as XML events.
Imports System.Linq
Imports System.Threading

Public Class ELLEDORQuote
    Implements ITerminalClient

#Region "Declarations"
    Public Event OnELLEDORQuoteSnapXML(ByRef bstrQuote As String)
    Public Event OnELLEDORQuoteUpdateXML(ByRef bstrQuote As String)
    Public Event OnELLEDORShutdown()

    Private Class Registration
        Public strSymbol As String
        Public strExch As String
        Public bSnapped As Boolean
    End Class

    Private m_Context As SynchronizationContext = SynchronizationContext.Current
    ' The registrations are the terminal session's, shared by every quote object it serves.
    Private Shared m_cRegistered As New List(Of Registration)
    Private Shared m_bMdxRegistered As Boolean = False
    Private Shared m_bMdxAllSyms As Boolean = False
    ' Set when market data is registered for the current values too, not only the new ones.
    Private Shared m_bMdxSnapPending As Boolean = False
    ' The events of the session's latest tick, snaps marked True, built once for every object.
    Private Shared m_cTickEvents As New List(Of KeyValuePair(Of Boolean, String))
#End Region

    Public Sub New()
        Terminal.Attach(Me)
    End Sub

#Region "Registration"
    ''' <summary>
    ''' The symbol gets a snap carrying this exchange as soon as quotes.txt holds it, then an
    ''' update whenever its line changes. Registering again asks for a new snap.
    ''' </summary>
    Public Sub RegisterQuote(ByVal bstrSymbol As String, ByVal bstrExch As String)
        SyncLock m_cRegistered
            Dim Reg As Registration = m_cRegistered.Find(Function(r) UCase(r.strSymbol) = UCase(bstrSymbol) And r.strExch = bstrExch)
            If Reg Is Nothing Then
                Reg = New Registration With {.strSymbol = bstrSymbol, .strExch = bstrExch}
                m_cRegistered.Add(Reg)
            End If
            Reg.bSnapped = False
        End SyncLock
    End Sub

    Public Sub DeRegisterAllQuotes()
        SyncLock m_cRegistered
            m_cRegistered.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Market data (indicators, imbalances) for the registered symbols, or for all symbols. The
    ''' exchange and message type filters are not served: the stand-in sends all of them.
    ''' </summary>
    Public Sub RegisterMdxEx(ByRef structMdxRegEx As structELLEDORMdxRegEx)
        SyncLock m_cRegistered
            m_bMdxRegistered = structMdxRegEx.bReg <> 0
            m_bMdxAllSyms = structMdxRegEx.bAllSyms <> 0
            m_bMdxSnapPending = m_bMdxRegistered And structMdxRegEx.bNewOnly = 0
        End SyncLock
    End Sub
#End Region

#Region "Terminal"
    Friend Shared Sub OnSessionTick(ByVal cQuotes As Dictionary(Of String, String), ByVal cChangedQuotes As List(Of String))
        Dim cMessages As New List(Of KeyValuePair(Of Boolean, String))
        Dim strLine As String = Nothing

        SyncLock m_cRegistered
            For Each Reg As Registration In m_cRegistered
                If Not cQuotes.TryGetValue(UCase(Reg.strSymbol), strLine) Then Continue For
                If Not Reg.bSnapped Then
                    Dim Snap As structELLEDORQuoteSnap = MakeRecord(Of structELLEDORQuoteSnap)(strLine, Function(f) True)
                    Snap.bstrSymbol = Reg.strSymbol
                    Snap.bstrExch = Reg.strExch
                    Reg.bSnapped = True
                    cMessages.Add(New KeyValuePair(Of Boolean, String)(True, ToXml(Snap)))
                ElseIf cChangedQuotes.Contains(UCase(Reg.strSymbol)) Then
                    Dim Update As structELLEDORQuoteUpdate = MakeRecord(Of structELLEDORQuoteUpdate)(strLine, Function(f) Not MDX_FIELDS.Contains(f))
                    Update.bstrSymbol = Reg.strSymbol
                    Update.bstrExch = Reg.strExch
                    cMessages.Add(New KeyValuePair(Of Boolean, String)(False, ToXml(Update)))
                End If
            Next

            If m_bMdxRegistered Then
                For Each strKey As String In If(m_bMdxSnapPending, cQuotes.Keys.ToList(), cChangedQuotes)
                    If Not m_bMdxAllSyms AndAlso Not m_cRegistered.Exists(Function(r) UCase(r.strSymbol) = strKey) Then Continue For
                    strLine = cQuotes(strKey)
                    Dim cFields As Dictionary(Of String, String) = ParseLine(strLine)
                    If Not MDX_FIELDS.Any(Function(f) cFields.ContainsKey(f)) Then Continue For
                    Dim Mdx As structELLEDORQuoteUpdate = MakeRecord(Of structELLEDORQuoteUpdate)(strLine, Function(f) f = "bstrSymbol" OrElse MDX_FIELDS.Contains(f))
                    Mdx.bstrExch = "*"
                    cMessages.Add(New KeyValuePair(Of Boolean, String)(False, ToXml(Mdx)))
                Next
                m_bMdxSnapPending = False
            End If
            m_cTickEvents = cMessages
        End SyncLock
    End Sub

    Private Sub OnTerminalTick() Implements ITerminalClient.OnTerminalTick
        For Each Message As KeyValuePair(Of Boolean, String) In m_cTickEvents
            Dim strXml As String = Message.Value
            If Message.Key Then
                Deliver(m_Context, Sub() RaiseEvent OnELLEDORQuoteSnapXML(strXml))
            Else
                Deliver(m_Context, Sub() RaiseEvent OnELLEDORQuoteUpdateXML(strXml))
            End If
        Next
    End Sub

    Private Sub OnTerminalShutdown() Implements ITerminalClient.OnTerminalShutdown
        SyncLock m_cRegistered
            m_cRegistered.Clear()
            m_bMdxRegistered = False
        End SyncLock
        Deliver(m_Context, Sub() RaiseEvent OnELLEDORShutdown())
    End Sub
#End Region

End Class

Public Class ELLEDORQuoteClass
    Inherits ELLEDORQuote
End Class
