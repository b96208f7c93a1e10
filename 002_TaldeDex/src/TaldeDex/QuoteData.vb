' Keeps the latest quote for one symbol and publishes each changed field to Excel's real-time data
' topics. OnQuoteSnap copies a full snapshot, while OnQuoteUpdate copies only the fields that
' carry a value; both then read the imbalance and indicator values from shared maps and recompute
' the derived figures. Most property setters pass the new value to HandleUpdate. HandleUpdate
' stores it on the QuoteItem named after the property and queues that item's topic for Excel's
' next RtdUpdate. The setters for last, bid, ask and close price also copy the price onto the
' PositionData entries held for the current symbol and market.
Imports System.Collections.Generic
Imports TaldeDex.RtdGlobal

Namespace TaldeDex
''' <summary>
''' The class is exposed to COM under a fixed GUID and ProgId, so it can be created by that name
''' from outside .NET.
''' </summary>
<System.Runtime.InteropServices.Guid("5E2E7FCF-1E66-4C72-ABD4-BDCCD4731BEF"), _
 System.Runtime.InteropServices.ProgIdAttribute("TaldeDex.QuoteData")> _
Public Class QuoteData
    ''' <summary>
    ''' String fields start as a single space rather than an empty string; OnQuoteUpdate treats an
    ''' empty incoming string as "not sent".
    ''' </summary>
    Dim m_strAskExch As String = " "
    Dim m_strBbo As String = " "
    Dim m_strBidExch As String = " "
    Dim m_strCompanyName As String = " "
    Dim m_strCusip As String = " "
    Dim m_strExDivDate As String = " "
    Dim m_strExch As String = " "
    Dim m_strLastExch As String = " "
    Dim m_strListingExch As String = " "
    Dim m_strSymbol As String = " "
    Dim m_strTradeCondition As String = " "
    Dim m_strUpdateTime As String = " "

    ''' <summary>
    ''' Numeric fields start at zero; UpdateCalcDependentMembers treats a zero close price or zero
    ''' EPS as "unknown" and skips the division that would use it.
    ''' </summary>
    Dim m_f52WeekHigh As Double = 0#
    Dim m_f52WeekLow As Double = 0#
    Dim m_fAskPrice As Double = 0
    Dim m_fBeta As Double = 0#
    Dim m_fBidPrice As Double = 0
    Dim m_fClosePrice As Double = 0
    Dim m_fDivAmt As Double = 0#
    Dim m_fEPS As Double = 0#
    Dim m_fHighPrice As Double = 0
    Dim m_fLastPrice As Double = 0
    Dim m_fLowPrice As Double = 0
    Dim m_fOpenPrice As Double = 0
    Dim m_fVwap As Double = 0

    Dim m_nAskSize As Integer = 0
    Dim m_nAvgVolume As Integer = 0
    Dim m_nBidSize As Integer = 0
    Dim m_nCumVolume As Integer = 0
    Dim m_nDivFreq As Integer = 0
    Dim m_nLastSize As Integer = 0
    Dim m_nQuoteCondition As Integer = 0
    Dim m_nSharesOutstanding As Integer = 0
    Dim m_nSpCode As Integer = 0

    Dim m_fIndicatorHigh As Double = 0#
    Dim m_fIndicatorLow As Double = 0#
    Dim m_nMktImbalance As Integer = 0
    Dim m_nIntradayMktImbalance As Integer = 0
    Dim m_bValidMktImb As Boolean = False
    Dim m_bValidIntradayMktImb As Boolean = False

    'data items that are derived
    Dim m_fNetChange As Double = 0
    Dim m_fPercentChange As Double = 0
    ''' <summary>
    ''' Recomputed only when fEPS is non-zero; otherwise it keeps whatever value it last had.
    ''' </summary>
    Dim m_fPE As Double = 0
    ''' <summary>
    ''' Always nSharesOutstanding times fLastPrice, recomputed after every snapshot or update.
    ''' </summary>
    Dim m_fMarketCap As Double = 0

    ''' <summary>
    ''' VB Collection of QuoteItem keyed by property name; HandleUpdate publishes only the names
    ''' that have an entry here.
    ''' </summary>
    Dim m_cQuoteItems As New Collection



    ''' <summary>
    ''' Overwrites every field, including zeros and empty strings, through the property setters, so
    ''' each assignment also fires its HandleUpdate.
    ''' </summary>
    Public Sub OnQuoteSnap(ByRef structQuoteSnap As SterlingLib.structELLEDORQuoteSnap)

        strAskExch = structQuoteSnap.bstrAskExch
        strBbo = structQuoteSnap.bstrBbo
        strBidExch = structQuoteSnap.bstrBidExch
        strCompanyName = structQuoteSnap.bstrCompanyName
        strCusip = structQuoteSnap.bstrCusip
        strExDivDate = structQuoteSnap.bstrExDivDate
        ' strExch and strSymbol are assigned before any price. The price setters build the
        ' position key from these two values, so reordering would push prices onto the previous
        ' symbol's positions.
        strExch = structQuoteSnap.bstrExch
        strLastExch = structQuoteSnap.bstrLastExch
        strListingExch = structQuoteSnap.bstrListingExch
        strSymbol = structQuoteSnap.bstrSymbol
        strTradeCondition = structQuoteSnap.bstrTradeCondition
        strUpdateTime = structQuoteSnap.bstrUpdateTime

        f52WeekHigh = structQuoteSnap.f52WeekHigh
        f52WeekLow = structQuoteSnap.f52WeekLow
        ' fAskPrice, fBidPrice, fClosePrice and fLastPrice also update matching positions through
        ' their setters.
        fAskPrice = structQuoteSnap.fAskPrice
        fBeta = structQuoteSnap.fBeta
        fBidPrice = structQuoteSnap.fBidPrice
        fClosePrice = structQuoteSnap.fClosePrice
        fDivAmt = structQuoteSnap.fDivAmt
        fEPS = structQuoteSnap.fEps
        fHighPrice = structQuoteSnap.fHighPrice
        fLastPrice = structQuoteSnap.fLastPrice
        fLowPrice = structQuoteSnap.fLowPrice
        fOpenPrice = structQuoteSnap.fOpenPrice
        fVwap = structQuoteSnap.fVwap

        nAskSize = structQuoteSnap.nAskSize
        nAvgVolume = structQuoteSnap.nAvgVolume
        nBidSize = structQuoteSnap.nBidSize
        nCumVolume = structQuoteSnap.nCumVolume
        nDivFreq = structQuoteSnap.nDivFreq
        nLastSize = structQuoteSnap.nLastSize
        nQuoteCondition = structQuoteSnap.nQuoteCondition
        nSharesOutstanding = structQuoteSnap.nSharesOutstanding
        nSpCode = structQuoteSnap.nSpCode

        'handle the fact that NxCore uses local vars for these from cMaps
        If Not Lookup(cImbalanceMap, structQuoteSnap.bstrSymbol, nMktImbalance) Then
            nMktImbalance = 0
        End If
        If Not Lookup(cIndHighMap, structQuoteSnap.bstrSymbol, fIndicatorHigh) Then
            fIndicatorHigh = 0
        End If
        If Not Lookup(cIndLowMap, structQuoteSnap.bstrSymbol, fIndicatorLow) Then
            fIndicatorLow = 0
        End If

        ' Runs last because it reads fLastPrice, fClosePrice, nSharesOutstanding and fEPS, which
        ' must already hold this snapshot's values.
        UpdateCalcDependentMembers()

    End Sub
    ''' <summary>
    ''' Partial update: an empty string or a zero number means "unchanged". For example, an update
    ''' with fBidPrice 10.25 and fAskPrice 0 fires only the bid setter, and the ask keeps its
    ''' previous value. Close, 52-week, EPS, shares and company fields are not touched here.
    ''' </summary>
    Public Sub OnQuoteUpdate(ByRef structQuoteUpdate As SterlingLib.structELLEDORQuoteUpdate)

        If structQuoteUpdate.bstrAskExch <> "" Then strAskExch = structQuoteUpdate.bstrAskExch
        If structQuoteUpdate.bstrBbo <> "" Then strBbo = structQuoteUpdate.bstrBbo
        If structQuoteUpdate.bstrBidExch <> "" Then strBidExch = structQuoteUpdate.bstrBidExch
        If structQuoteUpdate.bstrLastExch <> "" Then strLastExch = structQuoteUpdate.bstrLastExch
        ' The symbol is applied before the prices for the same reason as in OnQuoteSnap: the
        ' position key comes from strSymbol.
        If structQuoteUpdate.bstrSymbol <> "" Then strSymbol = structQuoteUpdate.bstrSymbol
        If structQuoteUpdate.bstrTradeCondition <> "" Then strTradeCondition = structQuoteUpdate.bstrTradeCondition
        If structQuoteUpdate.bstrUpdateTime <> "" Then strUpdateTime = structQuoteUpdate.bstrUpdateTime

        If structQuoteUpdate.fAskPrice <> 0 Then fAskPrice = structQuoteUpdate.fAskPrice
        If structQuoteUpdate.fBidPrice <> 0 Then fBidPrice = structQuoteUpdate.fBidPrice
        If structQuoteUpdate.fHighPrice <> 0 Then fHighPrice = structQuoteUpdate.fHighPrice
        If structQuoteUpdate.fLastPrice <> 0 Then fLastPrice = structQuoteUpdate.fLastPrice
        If structQuoteUpdate.fLowPrice <> 0 Then fLowPrice = structQuoteUpdate.fLowPrice
        If structQuoteUpdate.fOpenPrice <> 0 Then fOpenPrice = structQuoteUpdate.fOpenPrice
        If structQuoteUpdate.fVwap <> 0 Then fVwap = structQuoteUpdate.fVwap

        If structQuoteUpdate.nAskSize <> 0 Then nAskSize = structQuoteUpdate.nAskSize
        If structQuoteUpdate.nBidSize <> 0 Then nBidSize = structQuoteUpdate.nBidSize
        If structQuoteUpdate.nCumVolume <> 0 Then nCumVolume = structQuoteUpdate.nCumVolume
        If structQuoteUpdate.nLastSize <> 0 Then nLastSize = structQuoteUpdate.nLastSize
        ' Unlike the other fields, the quote condition is always overwritten, including with 0;
        ' its setter does not call HandleUpdate.
        nQuoteCondition = structQuoteUpdate.nQuoteCondition

        'handle the fact that NxCore uses local vars for these from cMaps
        If Not Lookup(cImbalanceMap, structQuoteUpdate.bstrSymbol, nMktImbalance) Then
            nMktImbalance = 0
        End If
        If Not Lookup(cIndHighMap, structQuoteUpdate.bstrSymbol, fIndicatorHigh) Then
            fIndicatorHigh = 0
        End If
        If Not Lookup(cIndLowMap, structQuoteUpdate.bstrSymbol, fIndicatorLow) Then
            fIndicatorLow = 0
        End If

        ' Derived values are recomputed even when only a size or time changed, so they always
        ' reflect the current last and close prices.
        UpdateCalcDependentMembers()

    End Sub
    ''' <summary>
    ''' Worked example: close 50 and last 52 give net change 2 and percent change (52 - 50) / 50 *
    ''' 100 = 4; with EPS 2, PE is 26. With last 0 and close 50, last becomes 50 and both changes
    ''' become 0.
    ''' </summary>
    Public Sub UpdateCalcDependentMembers()

        'ensure that lastprice & close price have some value becasue many values are calculated from them
        If fLastPrice = 0 Then fLastPrice = fClosePrice

        ' A zero close would divide by zero, so the percent change is forced to 0 instead.
        If fClosePrice = 0 Then
            fPercentChange = 0
        Else
            fPercentChange = (fLastPrice - fClosePrice) / fClosePrice * 100
        End If
        fNetChange = fLastPrice - fClosePrice
        ' Integer times Double yields a Double, so a large share count cannot overflow here.
        fMarketCap = nSharesOutstanding * fLastPrice

        If fEPS <> 0 Then
            fPE = fLastPrice / fEPS
        End If

    End Sub
    ''' <summary>
    ''' The parameter shadows the fBidPrice property. The market suffix defaults to "E", becomes "O"
    ''' when strExch is "O", and becomes "X" for a 7-character symbol with "/" at index 3, such as
    ''' "EUR/USD". The last test wins over the exchange test.
    ''' </summary>
    Public Sub UpdateOnBidPriceChange(ByVal fBidPrice As Double)
        Dim cPositions As Collection
        Dim v As PositionData

        Dim strMkt As String = "E"
        If strExch = "O" Then
            strMkt = "O"
        End If
        If strSymbol.Length = 7 And strSymbol.IndexOf("/") = 3 Then
            strMkt = "X"
        End If

        ' The key looks like "IBM_E". When no collection exists for that key, nothing is changed.
        ' The Collection is 1-based, hence the loop from 1 to Count.
        If Lookup(cPositionMap, strSymbol & "_" & strMkt, cPositions) Then
            For i As Integer = 1 To cPositions.Count
                v = cPositions.Item(i)
                v.fBidPrice = fBidPrice
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same key rule as UpdateOnBidPriceChange; copies the ask price to each matching position.
    ''' </summary>
    Public Sub UpdateOnAskPriceChange(ByVal fAskPrice As Double)
        Dim cPositions As Collection
        Dim v As PositionData

        Dim strMkt As String = "E"
        If strExch = "O" Then
            strMkt = "O"
        End If
        If strSymbol.Length = 7 And strSymbol.IndexOf("/") = 3 Then
            strMkt = "X"
        End If

        If Lookup(cPositionMap, strSymbol & "_" & strMkt, cPositions) Then
            For i As Integer = 1 To cPositions.Count
                v = cPositions.Item(i)
                v.fAskPrice = fAskPrice
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same key rule as UpdateOnBidPriceChange; also reached from UpdateCalcDependentMembers when
    ''' the close price stands in for a missing last price.
    ''' </summary>
    Public Sub UpdateOnLastPriceChange(ByVal fLastPrice As Double)
        Dim cPositions As Collection
        Dim v As PositionData

        Dim strMkt As String = "E"
        If strExch = "O" Then
            strMkt = "O"
        End If
        If strSymbol.Length = 7 And strSymbol.IndexOf("/") = 3 Then
            strMkt = "X"
        End If

        If Lookup(cPositionMap, strSymbol & "_" & strMkt, cPositions) Then
            For i As Integer = 1 To cPositions.Count
                v = cPositions.Item(i)
                v.fLastPrice = fLastPrice
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same key rule as UpdateOnBidPriceChange; copies the close price to each matching position.
    ''' </summary>
    Public Sub UpdateOnClosePriceChange(ByVal fClosePrice As Double)
        Dim cPositions As Collection
        Dim v As PositionData

        Dim strMkt As String = "E"
        If strExch = "O" Then
            strMkt = "O"
        End If
        If strSymbol.Length = 7 And strSymbol.IndexOf("/") = 3 Then
            strMkt = "X"
        End If

        If Lookup(cPositionMap, strSymbol & "_" & strMkt, cPositions) Then
            For i As Integer = 1 To cPositions.Count
                v = cPositions.Item(i)
                v.fClosePrice = fClosePrice
            Next
        End If
    End Sub

    ''' <summary>
    ''' strType is the property name used as the cQuoteItems key. If no QuoteItem has that name, the
    ''' value is dropped, and neither the update flag nor the notify call fires.
    ''' </summary>
    Public Sub HandleUpdate(ByVal strType As String, ByVal objData As Object)
        Dim v As QuoteItem
        Dim q As QuoteItem

        'store the most recent value for later retrieval by Excel's first call to RtdFunction
        If Lookup(cQuoteItems, strType, v) Then
            ' Stored even when Excel has not yet asked for it, so the first RtdFunction call sees
            ' the latest value.
            v.objData = objData

            'add topic id to the list of topics to be updated on excel's next call to RtdUpdate
            If Not Lookup(cQuoteTopicsForUpdate, CStr(v.nTopicID), q) Then
                ' The shared update list is changed only while mutexQuoteTopics is held.
                mutexQuoteTopics.WaitOne()
                ' Keyed by the topic id as a string, so repeated changes before Excel drains the
                ' list leave one entry per topic.
                cQuoteTopicsForUpdate.Add(v, v.nTopicID)
                mutexQuoteTopics.ReleaseMutex()
            End If

            ' trigger an RtdUpdate from Excel
            bUpdateQuotes = True
            If bThrottleOnIdle Then
                ' With idle throttling enabled, the server is notified right away rather than
                ' waiting for the flag to be polled.
                QuoteServer.QuoteUpdateNotify()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Changing the symbol alters the key used by the position-update methods on the next price
    ''' change.
    ''' </summary>
    Public Property strSymbol() As String
        Get
            Return m_strSymbol
        End Get
        Set(ByVal value As String)
            m_strSymbol = value
            HandleUpdate("strSymbol", m_strSymbol)
        End Set
    End Property
    Public Property strExch() As String
        Get
            Return m_strExch
        End Get
        Set(ByVal value As String)
            m_strExch = value
            HandleUpdate("strExch", m_strExch)
        End Set
    End Property

    ''' <summary>
    ''' Publishes first, then copies the price to the positions for the current symbol and market
    ''' key.
    ''' </summary>
    Public Property fLastPrice() As Double
        Get
            Return m_fLastPrice
        End Get
        Set(ByVal value As Double)
            m_fLastPrice = value
            HandleUpdate("fLastPrice", m_fLastPrice)
            UpdateOnLastPriceChange(m_fLastPrice)
        End Set
    End Property
    Public Property fBidPrice() As Double
        Get
            Return m_fBidPrice
        End Get
        Set(ByVal value As Double)
            m_fBidPrice = value
            HandleUpdate("fBidPrice", m_fBidPrice)
            UpdateOnBidPriceChange(m_fBidPrice)
        End Set
    End Property
    Public Property fAskPrice() As Double
        Get
            Return m_fAskPrice
        End Get
        Set(ByVal value As Double)
            m_fAskPrice = value
            HandleUpdate("fAskPrice", m_fAskPrice)
            UpdateOnAskPriceChange(m_fAskPrice)
        End Set
    End Property
    Public Property fNetChange() As Double
        Get
            Return m_fNetChange
        End Get
        Set(ByVal value As Double)
            ' Snaps floating-point residue to zero, for example 0.0000001 from subtracting two
            ' equal prices, so the published value is exactly 0.
            If Math.Abs(value) < 0.000001 Then value = 0
            m_fNetChange = value
            HandleUpdate("fNetChange", m_fNetChange)
        End Set
    End Property
    Public Property fPercentChange() As Double
        Get
            Return m_fPercentChange
        End Get
        Set(ByVal value As Double)
            If Math.Abs(value) < 0.000001 Then value = 0
            m_fPercentChange = value
            HandleUpdate("fPercentChange", m_fPercentChange)
        End Set
    End Property
    ''' <summary>
    ''' A value of -1 is stored and published as 0; any other value, including other negatives,
    ''' passes through unchanged.
    ''' </summary>
    Public Property nLastSize() As Integer
        Get
            Return m_nLastSize
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then value = 0
            m_nLastSize = value
            HandleUpdate("nLastSize", m_nLastSize)
        End Set
    End Property
    Public Property nBidSize() As Integer
        Get
            Return m_nBidSize
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then value = 0
            m_nBidSize = value
            HandleUpdate("nBidSize", m_nBidSize)
        End Set
    End Property
    Public Property nAskSize() As Integer
        Get
            Return m_nAskSize
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then value = 0
            m_nAskSize = value
            HandleUpdate("nAskSize", m_nAskSize)
        End Set
    End Property
    ''' <summary>
    ''' High, low and open prices map -1 to 0 just like the size fields; the last, bid, ask and
    ''' close price setters do not.
    ''' </summary>
    Public Property fHighPrice() As Double
        Get
            Return m_fHighPrice
        End Get
        Set(ByVal value As Double)
            If value = -1 Then value = 0
            m_fHighPrice = value
            HandleUpdate("fHighPrice", m_fHighPrice)
        End Set
    End Property
    Public Property fLowPrice() As Double
        Get
            Return m_fLowPrice
        End Get
        Set(ByVal value As Double)
            If value = -1 Then value = 0
            m_fLowPrice = value
            HandleUpdate("fLowPrice", m_fLowPrice)
        End Set
    End Property
    Public Property fOpenPrice() As Double
        Get
            Return m_fOpenPrice
        End Get
        Set(ByVal value As Double)
            If value = -1 Then value = 0
            m_fOpenPrice = value
            HandleUpdate("fOpenPrice", m_fOpenPrice)
        End Set
    End Property
    ''' <summary>
    ''' Has no -1 mapping. A zero close disables the percent-change division in
    ''' UpdateCalcDependentMembers.
    ''' </summary>
    Public Property fClosePrice() As Double
        Get
            Return m_fClosePrice
        End Get
        Set(ByVal value As Double)
            m_fClosePrice = value
            HandleUpdate("fClosePrice", m_fClosePrice)
            UpdateOnClosePriceChange(m_fClosePrice)
        End Set
    End Property
    ''' <summary>
    ''' -1 becomes 0, as with the size fields.
    ''' </summary>
    Public Property nCumVolume() As Integer
        Get
            Return m_nCumVolume
        End Get
        Set(ByVal value As Integer)
            If value = -1 Then value = 0
            m_nCumVolume = value
            HandleUpdate("nCumVolume", m_nCumVolume)
        End Set
    End Property
    Public Property strUpdateTime() As String
        Get
            Return m_strUpdateTime
        End Get
        Set(ByVal value As String)
            m_strUpdateTime = value
            HandleUpdate("strUpdateTime", m_strUpdateTime)
        End Set
    End Property
    Public Property nAvgVolume() As Integer
        Get
            Return m_nAvgVolume
        End Get
        Set(ByVal value As Integer)
            m_nAvgVolume = value
            HandleUpdate("nAvgVolume", m_nAvgVolume)
        End Set
    End Property
    ''' <summary>
    ''' Set from cIndHighMap on each snapshot or update, and reset to 0 when the symbol has no
    ''' entry.
    ''' </summary>
    Public Property fIndicatorHigh() As Double
        Get
            Return m_fIndicatorHigh
        End Get
        Set(ByVal value As Double)
            m_fIndicatorHigh = value
            HandleUpdate("fIndicatorHigh", m_fIndicatorHigh)
        End Set
    End Property
    Public Property fIndicatorLow() As Double
        Get
            Return m_fIndicatorLow
        End Get
        Set(ByVal value As Double)
            m_fIndicatorLow = value
            HandleUpdate("fIndicatorLow", m_fIndicatorLow)
        End Set
    End Property
    ''' <summary>
    ''' Set from cImbalanceMap on each snapshot or update, and reset to 0 when the symbol has no
    ''' entry.
    ''' </summary>
    Public Property nMktImbalance() As Integer
        Get
            Return m_nMktImbalance
        End Get
        Set(ByVal value As Integer)
            m_nMktImbalance = value
            HandleUpdate("nMktImbalance", m_nMktImbalance)
        End Set
    End Property
    Public Property f52WeekHigh() As Double
        Get
            Return m_f52WeekHigh
        End Get
        Set(ByVal value As Double)
            m_f52WeekHigh = value
            HandleUpdate("f52WeekHigh", m_f52WeekHigh)
        End Set
    End Property
    Public Property f52WeekLow() As Double
        Get
            Return m_f52WeekLow
        End Get
        Set(ByVal value As Double)
            m_f52WeekLow = value
            HandleUpdate("f52WeekLow", m_f52WeekLow)
        End Set
    End Property
    ''' <summary>
    ''' Because tiny values are stored as 0, an EPS of 0.0000001 leaves fPE unchanged instead of
    ''' producing a huge ratio.
    ''' </summary>
    Public Property fEPS() As Double
        Get
            Return m_fEPS
        End Get
        Set(ByVal value As Double)
            If Math.Abs(value) < 0.000001 Then value = 0
            m_fEPS = value
            HandleUpdate("fEPS", m_fEPS)
        End Set
    End Property
    ''' <summary>
    ''' Tiny ratios snap to zero like the other derived values.
    ''' </summary>
    Public Property fPE() As Double
        Get
            Return m_fPE
        End Get
        Set(ByVal value As Double)
            If Math.Abs(value) < 0.000001 Then value = 0
            m_fPE = value
            HandleUpdate("fPE", m_fPE)
        End Set
    End Property
    ''' <summary>
    ''' The only input to fMarketCap besides fLastPrice. OnQuoteUpdate never changes it, so it holds
    ''' the snapshot value.
    ''' </summary>
    Public Property nSharesOutstanding() As Integer
        Get
            Return m_nSharesOutstanding
        End Get
        Set(ByVal value As Integer)
            m_nSharesOutstanding = value
            HandleUpdate("nSharesOutstanding", m_nSharesOutstanding)
        End Set
    End Property
    ''' <summary>
    ''' Written only by UpdateCalcDependentMembers in this class.
    ''' </summary>
    Public Property fMarketCap() As Double
        Get
            Return m_fMarketCap
        End Get
        Set(ByVal value As Double)
            m_fMarketCap = value
            HandleUpdate("fMarketCap", m_fMarketCap)
        End Set
    End Property
    Public Property fBeta() As Double
        Get
            Return m_fBeta
        End Get
        Set(ByVal value As Double)
            m_fBeta = value
            HandleUpdate("fBeta", m_fBeta)
        End Set
    End Property
    Public Property strExDivDate() As String
        Get
            Return m_strExDivDate
        End Get
        Set(ByVal value As String)
            m_strExDivDate = value
            HandleUpdate("strExDivDate", m_strExDivDate)
        End Set
    End Property
    Public Property nDivFreq() As Integer
        Get
            Return m_nDivFreq
        End Get
        Set(ByVal value As Integer)
            m_nDivFreq = value
            HandleUpdate("nDivFreq", m_nDivFreq)
        End Set
    End Property
    Public Property nSpCode() As Integer
        Get
            Return m_nSpCode
        End Get
        Set(ByVal value As Integer)
            m_nSpCode = value
            HandleUpdate("nSpCode", m_nSpCode)
        End Set
    End Property
    Public Property strCusip() As String
        Get
            Return m_strCusip
        End Get
        Set(ByVal value As String)
            m_strCusip = value
            HandleUpdate("strCusip", m_strCusip)
        End Set
    End Property
    Public Property fDivAmt() As Double
        Get
            Return m_fDivAmt
        End Get
        Set(ByVal value As Double)
            m_fDivAmt = value
            HandleUpdate("fDivAmt", m_fDivAmt)
        End Set
    End Property
    Public Property fVwap() As Double
        Get
            Return m_fVwap
        End Get
        Set(ByVal value As Double)
            m_fVwap = value
            HandleUpdate("fVwap", m_fVwap)
        End Set
    End Property

    ''' <summary>
    ''' From here on, the setters only store the value and never call HandleUpdate. Changes to these
    ''' fields are not queued for Excel, even if cQuoteItems has an entry with the same name.
    ''' </summary>
    Public Property strAskExch() As String
        Get
            Return m_strAskExch
        End Get
        Set(ByVal Value As String)
            m_strAskExch = Value
        End Set
    End Property
    Public Property strBbo() As String
        Get
            Return m_strBbo
        End Get
        Set(ByVal Value As String)
            m_strBbo = Value
        End Set
    End Property
    Public Property strBidExch() As String
        Get
            Return m_strBidExch
        End Get
        Set(ByVal Value As String)
            m_strBidExch = Value
        End Set
    End Property
    Public Property strCompanyName() As String
        Get
            Return m_strCompanyName
        End Get
        Set(ByVal Value As String)
            m_strCompanyName = Value
        End Set
    End Property
    Public Property strLastExch() As String
        Get
            Return m_strLastExch
        End Get
        Set(ByVal Value As String)
            m_strLastExch = Value
        End Set
    End Property
    Public Property strListingExch() As String
        Get
            Return m_strListingExch
        End Get
        Set(ByVal Value As String)
            m_strListingExch = Value
        End Set
    End Property
    ''' <summary>
    ''' Updated on every OnQuoteUpdate, but never published through HandleUpdate.
    ''' </summary>
    Public Property nQuoteCondition() As Integer
        Get
            Return m_nQuoteCondition
        End Get
        Set(ByVal Value As Integer)
            m_nQuoteCondition = Value
        End Set
    End Property
    Public Property strTradeCondition() As String
        Get
            Return m_strTradeCondition
        End Get
        Set(ByVal Value As String)
            m_strTradeCondition = Value
        End Set
    End Property
    ''' <summary>
    ''' Not assigned anywhere in this class; it changes only when set from outside.
    ''' </summary>
    Public Property nIntradayMktImbalance() As Integer
        Get
            Return m_nIntradayMktImbalance
        End Get
        Set(ByVal Value As Integer)
            m_nIntradayMktImbalance = Value
        End Set
    End Property
    Public Property bValidMktImb() As Boolean
        Get
            Return m_bValidMktImb
        End Get
        Set(ByVal Value As Boolean)
            m_bValidMktImb = Value
        End Set
    End Property
    Public Property bValidIntradayMktImb() As Boolean
        Get
            Return m_bValidIntradayMktImb
        End Get
        Set(ByVal Value As Boolean)
            m_bValidIntradayMktImb = Value
        End Set
    End Property
    ''' <summary>
    ''' HandleUpdate reads the collection through this property, so replacing it changes which names
    ''' are published from then on.
    ''' </summary>
    Public Property cQuoteItems() As Collection
        Get
            Return m_cQuoteItems
        End Get
        Set(ByVal Value As Collection)
            m_cQuoteItems = Value
        End Set
    End Property

End Class
End Namespace
