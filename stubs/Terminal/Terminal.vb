' Stand-in for the trading terminal behind the ELLEDOR classes of its COM library.
' The terminal's quotes and positions are plain text files in one folder, which the user edits:
' the folder named by the ELLEDOR_TERMINAL_DIR environment variable, else the "terminal" folder
' beside this assembly.
'   quotes.txt     one line per symbol, e.g. "bstrSymbol=IBM fLastPrice=120.5 fClosePrice=119"
'   positions.txt  one line per position, e.g. "bstrSym=IBM bstrInstrument=E bstrAcct=ACCT1 nSharesBot=100"
' Each line is field=value pairs named as the fields of the structs in Structs.vb (a value may hold
' spaces); lines starting with # are comments. A file named "shutdown" put in the folder shuts the
' terminal down: it is removed, OnELLEDORShutdown fires and the registrations are cleared.
' The registrations belong to this one terminal session: every live quote and position object
' receives what any of them registered.
' The folder is read every POLL_MILLISECS; what changed is sent as events on that thread, or through
' the SynchronizationContext that was current when the object was created (as COM calls an STA back).
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml.Serialization

''' <summary>
''' The quote and position objects that the terminal feeds.
''' </summary>
Friend Interface ITerminalClient
    Sub OnTerminalTick()
    Sub OnTerminalShutdown()
End Interface

Friend Module Terminal

#Region "Declarations"
    Public Const DATA_DIR_VARIABLE As String = "ELLEDOR_TERMINAL_DIR"
    Public Const QUOTES_FILE As String = "quotes.txt"
    Public Const POSITIONS_FILE As String = "positions.txt"
    Public Const SHUTDOWN_FILE As String = "shutdown"
    Private Const POLL_MILLISECS As Integer = 200

    ''' <summary>
    ''' Fields of structELLEDORQuoteUpdate that only market data (MDX) updates carry.
    ''' </summary>
    Public ReadOnly MDX_FIELDS As String() = {"bValidIndicators", "fIndicatorHigh", "fIndicatorLow", "nMdxMsgType", "nImbalance"}

    ''' <summary>
    ''' Set by ELLEDORApp.SetModeXML: the objects send their XML events only in XML mode.
    ''' </summary>
    Public bModeXML As Boolean = False

    Private m_cClients As New List(Of WeakReference)
    Private m_Timer As Timer
    ' The files' lines as last read, keyed by symbol or by symbol, instrument and account.
    Private m_cQuoteLines As New Dictionary(Of String, String)
    Private m_cPositionLines As New Dictionary(Of String, String)
#End Region

#Region "Clients"
    Public Sub Attach(ByVal Client As ITerminalClient)
        SyncLock m_cClients
            m_cClients.Add(New WeakReference(Client))
            If m_Timer Is Nothing Then
                m_Timer = New Timer(AddressOf OnTimer, Nothing, POLL_MILLISECS, Timeout.Infinite)
            End If
        End SyncLock
    End Sub

    Private Function LiveClients() As List(Of ITerminalClient)
        Dim cLive As New List(Of ITerminalClient)
        SyncLock m_cClients
            m_cClients.RemoveAll(Function(r) Not r.IsAlive)
            For Each r As WeakReference In m_cClients
                Dim Client As ITerminalClient = CType(r.Target, ITerminalClient)
                If Client IsNot Nothing Then cLive.Add(Client)
            Next
        End SyncLock
        Return cLive
    End Function

    ''' <summary>
    ''' Sends one event as a COM server would: through the client's context when it has one, and a
    ''' handler's failure goes back to the terminal, which ignores it.
    ''' </summary>
    Public Sub Deliver(ByVal Context As SynchronizationContext, ByVal Message As Action)
        If Context Is Nothing Then
            RunHandler(Message)
        Else
            Context.Post(Sub(state) RunHandler(Message), Nothing)
        End If
    End Sub

    Private Sub RunHandler(ByVal Message As Action)
        Try
            Message()
        Catch ex As Exception
            Console.Error.WriteLine("terminal stand-in: an event handler failed: " & ex.ToString())
        End Try
    End Sub
#End Region

#Region "Polling"
    Private Sub OnTimer(ByVal state As Object)
        Try
            Dim cClients As List(Of ITerminalClient) = LiveClients()
            If cClients.Count > 0 Then
                Dim strShutdown As String = Path.Combine(DataDir(), SHUTDOWN_FILE)
                If File.Exists(strShutdown) Then
                    File.Delete(strShutdown)
                    SyncLock m_cClients
                        m_cClients.Clear()
                    End SyncLock
                    For Each Client As ITerminalClient In cClients
                        Client.OnTerminalShutdown()
                    Next
                Else
                    Dim cQuotes As Dictionary(Of String, String) = ReadQuotes()
                    Dim cPositions As Dictionary(Of String, String) = ReadPositions()
                    Dim cChangedQuotes As List(Of String) = Changed(m_cQuoteLines, cQuotes)
                    Dim cChangedPositions As List(Of String) = Changed(m_cPositionLines, cPositions)
                    m_cQuoteLines = cQuotes
                    m_cPositionLines = cPositions
                    ELLEDORQuote.OnSessionTick(cQuotes, cChangedQuotes)
                    ELLEDORPosition.OnSessionTick(cPositions, cChangedPositions)
                    If bModeXML Then
                        For Each Client As ITerminalClient In cClients
                            Client.OnTerminalTick()
                        Next
                    End If
                End If
            End If
        Catch ex As IOException
            ' A file being saved right now is read again at the next tick.
        Catch ex As UnauthorizedAccessException
        Finally
            m_Timer.Change(POLL_MILLISECS, Timeout.Infinite)
        End Try
    End Sub

    Private Function Changed(ByVal cOld As Dictionary(Of String, String), ByVal cNew As Dictionary(Of String, String)) As List(Of String)
        Dim cKeys As New List(Of String)
        Dim strOld As String = Nothing
        For Each Entry As KeyValuePair(Of String, String) In cNew
            If Not cOld.TryGetValue(Entry.Key, strOld) OrElse strOld <> Entry.Value Then cKeys.Add(Entry.Key)
        Next
        Return cKeys
    End Function
#End Region

#Region "Data files"
    Public Function DataDir() As String
        Dim strDir As String = Environment.GetEnvironmentVariable(DATA_DIR_VARIABLE)
        If String.IsNullOrEmpty(strDir) Then
            strDir = Path.Combine(Path.GetDirectoryName(GetType(Terminal).Assembly.Location), "terminal")
        End If
        Return strDir
    End Function

    ''' <summary>
    ''' quotes.txt's lines keyed by upper-cased symbol; the first line of a symbol counts.
    ''' </summary>
    Public Function ReadQuotes() As Dictionary(Of String, String)
        Return ReadLines(QUOTES_FILE, New String() {"bstrSymbol"})
    End Function

    ''' <summary>
    ''' positions.txt's lines keyed by PositionKey, in the file's order.
    ''' </summary>
    Public Function ReadPositions() As Dictionary(Of String, String)
        Return ReadLines(POSITIONS_FILE, New String() {"bstrSym", "bstrInstrument", "bstrAcct"})
    End Function

    Public Function PositionKey(ByVal strSym As String, ByVal strInstrument As String, ByVal strAcct As String) As String
        Return UCase(strSym & "|" & strInstrument & "|" & strAcct)
    End Function

    Private Function ReadLines(ByVal strFile As String, ByVal aKeyFields As String()) As Dictionary(Of String, String)
        Dim cLines As New Dictionary(Of String, String)
        Dim strPath As String = Path.Combine(DataDir(), strFile)
        If Not File.Exists(strPath) Then Return cLines

        For Each strLine As String In File.ReadAllLines(strPath)
            strLine = strLine.Trim()
            If strLine = "" OrElse strLine.StartsWith("#") Then Continue For
            Dim cFields As Dictionary(Of String, String) = ParseLine(strLine)
            Dim aValues(aKeyFields.Length - 1) As String
            For i As Integer = 0 To aKeyFields.Length - 1
                cFields.TryGetValue(aKeyFields(i), aValues(i))
            Next
            Dim strKey As String = UCase(String.Join("|", aValues))
            If aValues(0) <> "" AndAlso Not cLines.ContainsKey(strKey) Then cLines.Add(strKey, strLine)
        Next
        Return cLines
    End Function

    ''' <summary>
    ''' "a=1 b=two words c=3" gives a, b and c; a word without "=" belongs to the value before it.
    ''' </summary>
    Public Function ParseLine(ByVal strLine As String) As Dictionary(Of String, String)
        Dim cFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim strLast As String = Nothing
        For Each strWord As String In strLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim iEq As Integer = strWord.IndexOf("="c)
            If iEq > 0 Then
                strLast = strWord.Substring(0, iEq)
                cFields(strLast) = strWord.Substring(iEq + 1)
            ElseIf strLast IsNot Nothing Then
                cFields(strLast) = cFields(strLast) & " " & strWord
            End If
        Next
        Return cFields
    End Function

    ''' <summary>
    ''' A record of type T with every string empty and the line's fields set, except those that
    ''' bInclude turns down. A field T lacks, or a value that does not parse, is left out.
    ''' </summary>
    Public Function MakeRecord(Of T As Structure)(ByVal strLine As String, ByVal bInclude As Func(Of String, Boolean)) As T
        ' Held as ValueType, not Object: VB hands a copy of a boxed structure held in an Object on.
        Dim objRecord As ValueType = New T()
        For Each fi As FieldInfo In GetType(T).GetFields()
            If fi.FieldType Is GetType(String) Then fi.SetValue(objRecord, "")
        Next
        For Each Entry As KeyValuePair(Of String, String) In ParseLine(strLine)
            Dim fi As FieldInfo = GetType(T).GetField(Entry.Key, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If fi Is Nothing OrElse Not bInclude(fi.Name) Then Continue For
            Try
                fi.SetValue(objRecord, Convert.ChangeType(Entry.Value, fi.FieldType, CultureInfo.InvariantCulture))
            Catch ex As FormatException
            Catch ex As OverflowException
            End Try
        Next
        Return CType(objRecord, T)
    End Function

    Public Function ToXml(ByVal objRecord As Object) As String
        Dim xSerial As New XmlSerializer(objRecord.GetType())
        Using xString As New StringWriter(CultureInfo.InvariantCulture)
            xSerial.Serialize(xString, objRecord)
            Return xString.ToString()
        End Using
    End Function
#End Region

End Module
