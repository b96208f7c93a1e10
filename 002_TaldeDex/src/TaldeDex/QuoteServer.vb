' Serves live quote fields to Excel through the RTD server interface. Excel passes each topic's
' symbol, exchange and field name to ConnectData. That method turns the topic into a QuoteItem
' stored in shared RtdGlobal collections: by topic ID, and by field name under the symbol's
' QuoteData. A symbol's first request registers it with the SterlingLib quote object and returns
' "Waiting...". Pending items queued in cQuoteTopicsForUpdate are handed to Excel by RefreshData
' under a mutex. A timer calls UpdateNotify only when bUpdateQuotes is set. ServerStart must run
' before any notify, because it stores the callback those notifies use.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Timers
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports SterlingLib

Namespace TaldeDex
<ProgId("TaldeDex.QuoteItem")> _
<Guid("43FF1A6C-C5BB-466D-8701-10E569422DBB")> _
Public Class QuoteItem
    Private m_strSymAndExch As String
    Private m_strType As String
    Private m_nTopicID As Integer
    ''' <summary>
    ''' Holds the value sent to Excel. It is filled once by FindData in the constructor and
    ''' afterwards only through objData.
    ''' </summary>
    Private m_objData As Object

    Public Sub New(ByVal strSymAndExch As String, ByVal strType As String, ByVal nTopicID As Integer)
        m_strSymAndExch = strSymAndExch
        m_strType = strType
        m_nTopicID = nTopicID
        m_objData = FindData(m_strSymAndExch, strType)
    End Sub

    Public Property strSymAndExch() As String
        Get
            Return m_strSymAndExch
        End Get
        Set(ByVal Value As String)
            m_strSymAndExch = Value
        End Set
    End Property

    Public Property strType() As String
        Get
            Return m_strType
        End Get
        Set(ByVal Value As String)
            m_strType = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by RefreshData to tell Excel which cell topic a value belongs to.
    ''' </summary>
    Public Property nTopicID() As Integer
        Get
            Return m_nTopicID
        End Get
        Set(ByVal Value As Integer)
            m_nTopicID = Value
        End Set
    End Property

    Public Property objData() As Object
        Get
            Return m_objData
        End Get
        Set(ByVal Value As Object)
            m_objData = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the field name to the same-named QuoteData member with a Select Case on exact strings.
    ''' For example, "fBidPrice" returns objQuote.fBidPrice. An unknown field name, or a key missing
    ''' from cQuotes, leaves objReturn unassigned, so Nothing is returned.
    ''' </summary>
    Public Function FindData(ByVal strSymAndExch As String, ByVal strType As String) As Object
        Dim objQuote As QuoteData
        Dim objReturn As Object

        ' Lookup's Boolean result gates the read; objQuote is only usable when it returns True.
        If (RtdGlobal.Lookup(RtdGlobal.cQuotes, strSymAndExch, objQuote)) Then
            Select Case strType
                Case "strCusip"
                    objReturn = objQuote.strCusip
                Case "strExDivDate"
                    objReturn = objQuote.strExDivDate
                Case "strSymbol"
                    objReturn = objQuote.strSymbol
                Case "strUpdateTime"
                    objReturn = objQuote.strUpdateTime
                Case "f52WeekHigh"
                    objReturn = objQuote.f52WeekHigh
                Case "f52WeekLow"
                    objReturn = objQuote.f52WeekLow
                Case "fAskPrice"
                    objReturn = objQuote.fAskPrice
                Case "fBeta"
                    objReturn = objQuote.fBeta
                Case "fBidPrice"
                    objReturn = objQuote.fBidPrice
                Case "fClosePrice"
                    objReturn = objQuote.fClosePrice
                Case "fDivAmt"
                    objReturn = objQuote.fDivAmt
                Case "fEPS"
                    objReturn = objQuote.fEPS
                Case "fHighPrice"
                    objReturn = objQuote.fHighPrice
                Case "fLastPrice"
                    objReturn = objQuote.fLastPrice
                Case "fOpenPrice"
                    objReturn = objQuote.fOpenPrice
                Case "fLowPrice"
                    objReturn = objQuote.fLowPrice
                Case "fVwap"
                    objReturn = objQuote.fVwap
                Case "fIndicatorHigh"
                    objReturn = objQuote.fIndicatorHigh
                Case "fIndicatorLow"
                    objReturn = objQuote.fIndicatorLow
                Case "nAskSize"
                    objReturn = objQuote.nAskSize
                Case "nAvgVolume"
                    objReturn = objQuote.nAvgVolume
                Case "nBidSize"
                    objReturn = objQuote.nBidSize
                Case "nCumVolume"
                    objReturn = objQuote.nCumVolume
                Case "nDivFreq"
                    objReturn = objQuote.nDivFreq
                Case "nLastSize"
                    objReturn = objQuote.nLastSize
                Case "nSharesOutstanding"
                    objReturn = objQuote.nSharesOutstanding
                Case "nSpCode"
                    objReturn = objQuote.nSpCode
                Case "nMktImbalance"
                    objReturn = objQuote.nMktImbalance
                Case "fNetChange"
                    objReturn = objQuote.fNetChange
                Case "fPE"
                    objReturn = objQuote.fPE
                Case "fPercentChange"
                    objReturn = objQuote.fPercentChange
                Case "fMarketCap"
                    objReturn = objQuote.fMarketCap
            End Select
        End If

        Return objReturn
    End Function
End Class

''' <summary>
''' Excel's RTD formula creates this server through COM by the ProgId "Quote.Server".
''' </summary>
<ProgId("Quote.Server")> _
<Guid("29EF663A-2B64-4719-99DC-49ED94BF2FD6")> _
<ComVisible(True)> _
Public Class QuoteServerClass
    Implements Excel.IRtdServer

    ''' <summary>
    ''' This callback is set by ServerStart and cleared by ServerTerminate. Both notify paths call
    ''' through it.
    ''' </summary>
    Private m_ExcelRTDUpdate As Excel.IRTDUpdateEvent
    ''' <summary>
    ''' WithEvents makes each Timer assigned here raise m_Timer_Elapsed with no explicit AddHandler.
    ''' </summary>
    Private WithEvents m_Timer As Timers.Timer

    Public Sub New()
        ' Publishes this instance globally so other code can reach QuoteUpdateNotify.
        RtdGlobal.QuoteServer = Me

        ' Excel's RTD throttle interval is in milliseconds, and zero selects idle-loop updating in
        ' SetTimer.
        SetTimer(RtdGlobal.ExcelHandle.ExcelApp.RTD.ThrottleInterval)
    End Sub

    Public Function ConnectData(ByVal TopicID As Integer, ByRef Strings As System.Array, ByRef GetNewValues As Boolean) As Object Implements Microsoft.Office.Interop.Excel.IRtdServer.ConnectData

        Dim strExchangeAndSymbol As String
        Dim bSnapshotRequest As Boolean
        Dim objQuote As QuoteData
        Dim objQuoteItem As QuoteItem
        Dim strSymbol As String
        Dim strType As String
        Dim strExch As String
        Dim strSymAndExch As String

        ' Tells Excel to take the value returned by this call.
        GetNewValues = True

        ' Strings must hold at least three entries (symbol, exchange, field); fewer entries throw
        ' an index error.
        strSymbol = Strings(0)
        strExch = Strings(1)
        strType = Strings(2)

        ' For example, symbol "ABC" and exchange "X" give the key "ABC.X", which is used for
        ' cQuotes and cRequestedSnap.
        strSymAndExch = Strings(0) & "." & Strings(1)

        ' The three SterlingLib objects are created together whenever either the position or the
        ' quote object is missing. After that, XML mode is switched on and auto-enable runs. Or
        ' evaluates both sides.
        If (IsNothing(RtdGlobal.ELLEDORPosition) Or IsNothing(RtdGlobal.ELLEDORQuote)) Then
            RtdGlobal.ELLEDORApp = New SterlingLib.ELLEDORApp
            RtdGlobal.ELLEDORPosition = New SterlingLib.ELLEDORPosition
            RtdGlobal.ELLEDORQuote = New SterlingLib.ELLEDORQuote

            RtdGlobal.bRTDEnabled = True

            RtdGlobal.ELLEDORApp.SetModeXML(True)
            RtdGlobal.ExcelHandle.OnAutoEnable()
        End If

        'See if the symbol has been requested before...
        If (Not RtdGlobal.Lookup(RtdGlobal.cQuotes, strSymAndExch, objQuote)) Then
            'this is the first time THIS symbol has been requested...

            objQuote = New QuoteData
            ' Collection.Add throws on a duplicate key, so this runs only after the lookup failed.
            RtdGlobal.cQuotes.Add(objQuote, strSymAndExch)

            'No quote should be updating at this point, so we can assume that 
            'the data will be updated with a snapshot request.
            objQuoteItem = New QuoteItem(strSymAndExch, strType, TopicID)
            objQuote.cQuoteItems.Add(objQuoteItem, strType)
            ' The Integer TopicID becomes a string key here. DisconnectData removes it with
            ' CStr(TopicID), so both sides must keep the same conversion.
            RtdGlobal.cQuoteItems.Add(objQuoteItem, TopicID)

            'Mark the snapshot as requested and register the symbol for quotes.
            RtdGlobal.SetAt(RtdGlobal.cRequestedSnap, strSymAndExch, True)
            ' The symbol and exchange are passed separately, not as the joined key.
            RtdGlobal.ELLEDORQuote.RegisterQuote(strSymbol, strExch)

            ' Excel shows this placeholder until RefreshData delivers the real value.
            ConnectData = "Waiting..."

        Else
            'this symbol has been requested before.
            'see if we are watching it and whether a snapshot has already been requested.

            If RtdGlobal.Lookup(RtdGlobal.cMDXSymbols, strSymbol, strExchangeAndSymbol) And Not RtdGlobal.Lookup(RtdGlobal.cRequestedSnap, strSymAndExch, bSnapshotRequest) Then
                'Add it to our tables and register for quotes.

                objQuoteItem = New QuoteItem(strSymAndExch, strType, TopicID)
                objQuote.cQuoteItems.Add(objQuoteItem, strType)
                RtdGlobal.cQuoteItems.Add(objQuoteItem, TopicID)

                RtdGlobal.SetAt(RtdGlobal.cRequestedSnap, strSymAndExch, True)

                RtdGlobal.ELLEDORQuote.RegisterQuote(strSymbol, strExch)
                ConnectData = "Waiting..."

            Else
                'Add this field to the fields we are watching if we are not already watching it.
                If (Not RtdGlobal.Lookup(objQuote.cQuoteItems, strType, objQuoteItem)) Then
                    objQuoteItem = New QuoteItem(strSymAndExch, strType, TopicID)
                    objQuote.cQuoteItems.Add(objQuoteItem, strType)
                    RtdGlobal.cQuoteItems.Add(objQuoteItem, TopicID)
                End If

                ' Returns whatever the item currently holds. This is the value read at its
                ' construction unless objData was set since.
                ConnectData = objQuoteItem.objData
            End If
        End If

    End Function

    ''' <summary>
    ''' Reverses ConnectData's bookkeeping: it removes the field from the symbol's items and the
    ''' topic from cQuoteItems. The QuoteData and the symbol's registration stay in place. Indexing
    ''' or removing a key that is not present throws.
    ''' </summary>
    Public Sub DisconnectData(ByVal TopicID As Integer) Implements Microsoft.Office.Interop.Excel.IRtdServer.DisconnectData

        Dim strSymAndExch As String
        Dim strType As String
        Dim objQuote As QuoteData
        Dim objQuoteItem As QuoteItem

        objQuoteItem = CType(RtdGlobal.cQuoteItems(CStr(TopicID)), QuoteItem)
        strSymAndExch = objQuoteItem.strSymAndExch
        strType = objQuoteItem.strType

        objQuote = CType(RtdGlobal.cQuotes(strSymAndExch), QuoteData)
        objQuote.cQuoteItems.Remove(strType)

        RtdGlobal.cQuoteItems.Remove(CStr(TopicID))

    End Sub

    ''' <summary>
    ''' Excel treats 1 as the server still being alive.
    ''' </summary>
    Public Function Heartbeat() As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.Heartbeat
        Return 1
    End Function

    ''' <summary>
    ''' Holds mutexQuoteTopics while reading and swapping the pending collection, so no update is lost between
    ''' the copy and the reset.
    ''' </summary>
    Public Function RefreshData(ByRef TopicCount As Integer) As System.Array Implements Microsoft.Office.Interop.Excel.IRtdServer.RefreshData
        Dim nIndex As Integer
        Dim objQuoteItem As QuoteItem

        ' The mutex must be held while the array is built and the collection is replaced. An
        ' update queued in between would otherwise be lost.
        RtdGlobal.mutexQuoteTopics.WaitOne()

        ' Builds the two-row array Excel expects: row 0 holds topic IDs and row 1 holds values.
        ' With no pending items the upper bound is -1, giving an empty second dimension and
        ' TopicCount 0.
        Dim aRefreshData(1, RtdGlobal.cQuoteTopicsForUpdate.Count - 1) As Object

        ' Collection indexes start at 1, so index nIndex goes to column nIndex - 1. For example,
        ' two pending items fill columns 0 and 1.
        For nIndex = 1 To RtdGlobal.cQuoteTopicsForUpdate.Count
            objQuoteItem = CType(RtdGlobal.cQuoteTopicsForUpdate.Item(nIndex), QuoteItem)
            aRefreshData(0, nIndex - 1) = objQuoteItem.nTopicID
            aRefreshData(1, nIndex - 1) = objQuoteItem.objData
        Next
        TopicCount = RtdGlobal.cQuoteTopicsForUpdate.Count
        ' Replacing the collection empties the queue, so each queued item is sent once.
        RtdGlobal.cQuoteTopicsForUpdate = Nothing
        RtdGlobal.cQuoteTopicsForUpdate = New Collection

        RtdGlobal.mutexQuoteTopics.ReleaseMutex()

        Return aRefreshData
    End Function

    Public Function ServerStart(ByVal CallbackObject As Microsoft.Office.Interop.Excel.IRTDUpdateEvent) As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerStart
        ' Return value 1 reports a successful start to Excel.
        m_ExcelRTDUpdate = CallbackObject
        Return 1
    End Function

    Public Sub ServerTerminate() Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerTerminate
        m_ExcelRTDUpdate = Nothing

        ' The timer is stopped before being released, so no later tick calls UpdateNotify on the
        ' now-cleared callback.
        If (Not IsNothing(m_Timer)) Then
            m_Timer.Stop()
        End If
        m_Timer = Nothing

        ' The quotes are deregistered below, so a server started again registers each symbol anew.
        RtdGlobal.cQuotes = New Collection
        RtdGlobal.cRequestedSnap = New Collection
        RtdGlobal.ELLEDORQuote.DeRegisterAllQuotes()
    End Sub

    ''' <summary>
    ''' A zero interval hands throttling to the idle loop through bThrottleOnIdle. Any other value
    ''' reuses or creates a repeating timer with that interval.
    ''' </summary>
    Public Sub SetTimer(ByVal nMillisecs As Integer)

        If (nMillisecs = 0) Then
            'if throttle is zero, we will update on the main idle loop.
            m_Timer = Nothing
            RtdGlobal.bThrottleOnIdle = True
        Else
            RtdGlobal.bThrottleOnIdle = False

            If (Not IsNothing(m_Timer)) Then
                ' The existing timer is stopped and restarted, so the new interval applies from
                ' now.
                m_Timer.Stop()
                m_Timer.Interval = nMillisecs
                m_Timer.Start()
            Else
                m_Timer = New Timers.Timer(nMillisecs)
                m_Timer.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notifies Excel at once, bypassing the timer's flag check; ServerStart must already have run.
    ''' </summary>
    Public Sub QuoteUpdateNotify()
        m_ExcelRTDUpdate.UpdateNotify()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Any number of updates flagged within one interval result in
    ''' one UpdateNotify. For example, ten updates in a 2000 ms window produce one notify, after
    ''' which the flag is cleared.
    ''' </summary>
    Private Sub m_Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_Timer.Elapsed
        If (RtdGlobal.bUpdateQuotes) Then
            m_ExcelRTDUpdate.UpdateNotify()
            RtdGlobal.bUpdateQuotes = False
        End If
    End Sub
End Class
End Namespace
