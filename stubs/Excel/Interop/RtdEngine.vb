' Stand-in for Excel's RTD engine: a cell whose formula is =RTD("ProgId", , "topic", ...) (the
' arguments split by commas, as Formula takes them in any regional setting) gets its value from
' the RTD server of that ProgId. The server is created through Application.ProgIdFactory when a
' formula first names it and started with its own callback; cells with the same topics share one
' topic ID. UpdateNotify (from any thread) has RefreshData called through the
' SynchronizationContext current when the first server started (the window's thread), else on the
' notifying thread; its values go into the topics' cells.
' A cell's topic is disconnected when its formula changes, and a server left with no topic is
' terminated (the next formula starts it anew); CloseRtdServers terminates the servers.
Imports System.Text
Imports System.Threading

Namespace Microsoft.Office.Interop.Excel

    Friend Class RtdEngine

        ''' <summary>
        ''' One started server and the callback handed to it.
        ''' </summary>
        Private Class ServerLink
            Implements IRTDUpdateEvent

            Public Engine As RtdEngine
            Public Server As IRtdServer
            Public bRefreshPending As Boolean

            Public Sub UpdateNotify() Implements IRTDUpdateEvent.UpdateNotify
                Engine.OnUpdateNotify(Me)
            End Sub
        End Class

        Private Class Topic
            Public strKey As String
            Public nTopicID As Integer
            Public Link As ServerLink
            Public objValue As Object
            Public cCells As New List(Of Cell)
        End Class

        Private m_App As Application
        Private m_Lock As New Object
        Private m_Context As SynchronizationContext
        Private m_nLastTopicID As Integer = 0
        Private m_cServers As New Dictionary(Of String, ServerLink)(StringComparer.OrdinalIgnoreCase)
        Private m_cTopics As New Dictionary(Of String, Topic)(StringComparer.OrdinalIgnoreCase)
        Private m_cTopicsByID As New Dictionary(Of Integer, Topic)
        Private m_cCellTopics As New Dictionary(Of Cell, Topic)
        Private m_cSheets As New HashSet(Of _Worksheet)

        Public Sub New(ByVal app As Application)
            m_App = app
        End Sub

        ''' <summary>
        ''' Called for each cell whose formula was just set: drops its old topic and, for an RTD
        ''' formula, connects its topic and puts the server's first value in the cell.
        ''' </summary>
        Public Sub OnFormula(ByVal sheet As _Worksheet, ByVal c As Cell)
            Dim strProgId As String = Nothing
            Dim aTopics As Object() = Nothing
            Dim bRtd As Boolean = ParseRtd(c.Formula, strProgId, aTopics)
            Dim strKey As String = If(bRtd, strProgId & ChrW(0) & String.Join(ChrW(0), aTopics), Nothing)
            SyncLock m_Lock
                Dim t As Topic = Nothing
                If m_cCellTopics.TryGetValue(c, t) Then
                    If t.strKey = strKey Then
                        c.Value = t.objValue
                        Return
                    End If
                    m_cCellTopics.Remove(c)
                    t.cCells.Remove(c)
                    If t.cCells.Count = 0 Then Disconnect(t)
                End If
                If Not bRtd Then Return

                m_cSheets.Add(sheet)
                If Not m_cTopics.TryGetValue(strKey, t) Then
                    Dim Link As ServerLink = StartServer(strProgId)
                    If Link Is Nothing Then
                        c.Value = "#N/A"
                        Return
                    End If
                    m_nLastTopicID += 1
                    t = New Topic With {.strKey = strKey, .nTopicID = m_nLastTopicID, .Link = Link}
                    Try
                        Dim aStrings As Array = aTopics
                        Dim bGetNewValues As Boolean = True
                        t.objValue = ShownValue(Link.Server.ConnectData(t.nTopicID, aStrings, bGetNewValues))
                    Catch ex As Exception
                        Report("ConnectData", ex)
                        c.Value = "#N/A"
                        Return
                    End Try
                    m_cTopics.Add(strKey, t)
                    m_cTopicsByID.Add(t.nTopicID, t)
                End If
                t.cCells.Add(c)
                m_cCellTopics.Add(c, t)
                c.Value = t.objValue
            End SyncLock
        End Sub

        ''' <summary>
        ''' Terminates every started server, as closing the workbook does.
        ''' </summary>
        Public Sub TerminateAll()
            SyncLock m_Lock
                For Each Link As ServerLink In m_cServers.Values
                    Terminate(Link)
                Next
                m_cServers.Clear()
                m_cTopics.Clear()
                m_cTopicsByID.Clear()
                m_cCellTopics.Clear()
            End SyncLock
        End Sub

        Private Function StartServer(ByVal strProgId As String) As ServerLink
            Dim Link As ServerLink = Nothing
            If m_cServers.TryGetValue(strProgId, Link) Then Return Link
            Try
                Link = New ServerLink With {.Engine = Me}
                Link.Server = CType(m_App.ProgIdFactory.Invoke(strProgId), IRtdServer)
                If m_Context Is Nothing Then m_Context = SynchronizationContext.Current
                If Link.Server.ServerStart(Link) <= 0 Then Return Nothing
            Catch ex As Exception
                Report("creating " & strProgId, ex)
                Return Nothing
            End Try
            m_cServers.Add(strProgId, Link)
            Return Link
        End Function

        Private Sub Disconnect(ByVal t As Topic)
            m_cTopics.Remove(t.strKey)
            m_cTopicsByID.Remove(t.nTopicID)
            Try
                t.Link.Server.DisconnectData(t.nTopicID)
            Catch ex As Exception
                Report("DisconnectData", ex)
            End Try
            If m_cTopics.Values.Any(Function(o) o.Link Is t.Link) Then Return
            m_cServers.Remove(m_cServers.First(Function(kv) kv.Value Is t.Link).Key)
            Terminate(t.Link)
        End Sub

        Private Shared Sub Terminate(ByVal Link As ServerLink)
            Try
                Link.Server.ServerTerminate()
            Catch ex As Exception
                Report("ServerTerminate", ex)
            End Try
            Link.Server = Nothing
        End Sub

        Private Sub OnUpdateNotify(ByVal Link As ServerLink)
            SyncLock m_Lock
                If Link.bRefreshPending Then Return
                Link.bRefreshPending = True
            End SyncLock
            If m_Context Is Nothing Then
                Refresh(Link)
            Else
                m_Context.Post(Sub(state) Refresh(Link), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Asks the server for its changed topics and writes their values into the topics' cells.
        ''' </summary>
        Private Sub Refresh(ByVal Link As ServerLink)
            Dim cSheets As List(Of _Worksheet)
            SyncLock m_Lock
                Link.bRefreshPending = False
                If Link.Server Is Nothing Then Return
                Dim nCount As Integer = 0
                Dim aData As Array
                Try
                    aData = Link.Server.RefreshData(nCount)
                Catch ex As Exception
                    Report("RefreshData", ex)
                    Return
                End Try
                For i As Integer = 0 To nCount - 1
                    Dim t As Topic = Nothing
                    If m_cTopicsByID.TryGetValue(CInt(aData.GetValue(0, i)), t) AndAlso t.Link Is Link Then
                        t.objValue = ShownValue(aData.GetValue(1, i))
                        For Each c As Cell In t.cCells
                            c.Value = t.objValue
                        Next
                    End If
                Next
                cSheets = New List(Of _Worksheet)(m_cSheets)
            End SyncLock
            For Each sheet As _Worksheet In cSheets
                sheet.OnChange(sheet.Cells, False)
            Next
        End Sub

        ''' <summary>
        ''' A server's empty value shows as an empty cell.
        ''' </summary>
        Private Shared Function ShownValue(ByVal v As Object) As Object
            Return If(v Is Nothing, "", v)
        End Function

        ''' <summary>
        ''' =RTD("ProgId", "Server", "topic1", ...): the quoted or bare arguments between the commas;
        ''' at least one topic.
        ''' </summary>
        Private Shared Function ParseRtd(ByVal strFormula As String, ByRef strProgId As String, ByRef aTopics As Object()) As Boolean
            strFormula = strFormula.Trim()
            If Not strFormula.StartsWith("=RTD(", StringComparison.OrdinalIgnoreCase) OrElse Not strFormula.EndsWith(")") Then Return False
            Dim strBody As String = strFormula.Substring(5, strFormula.Length - 6)
            Dim cArgs As New List(Of Object)
            Dim sb As New StringBuilder
            Dim bQuoted As Boolean = False
            Dim i As Integer = 0
            Do While i < strBody.Length
                Dim ch As Char = strBody(i)
                If ch = """"c Then
                    If bQuoted AndAlso i + 1 < strBody.Length AndAlso strBody(i + 1) = """"c Then
                        sb.Append(ch)
                        i += 1
                    Else
                        bQuoted = Not bQuoted
                    End If
                ElseIf Not bQuoted AndAlso ch = ","c Then
                    cArgs.Add(sb.ToString())
                    sb.Clear()
                ElseIf bQuoted OrElse Not Char.IsWhiteSpace(ch) Then
                    sb.Append(ch)
                End If
                i += 1
            Loop
            cArgs.Add(sb.ToString())
            If bQuoted Or cArgs.Count < 3 OrElse CStr(cArgs(0)) = "" Then Return False
            strProgId = CStr(cArgs(0))
            aTopics = cArgs.GetRange(2, cArgs.Count - 2).ToArray()
            Return True
        End Function

        Private Shared Sub Report(ByVal strCall As String, ByVal ex As Exception)
            ' A COM server's failure goes back to Excel as an error code, which Excel ignores.
            Console.Error.WriteLine("Excel stand-in: RTD " & strCall & " failed: " & ex.Message)
        End Sub

    End Class

End Namespace
