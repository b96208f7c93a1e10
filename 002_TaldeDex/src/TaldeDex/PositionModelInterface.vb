' Keeps a live model of a trading position per account and symbol, and publishes each changed
' field to subscribed topics. PositionData takes a full position update from the SterlingLib
' position struct, copies its counters, pulls bid, ask, last and close prices from the shared
' quote collection, and derives net position, trade count, unrealized and total P&L and average
' price. Each publishing setter calls HandleUpdate, which finds the PositionItem registered under
' that field name, stores the new value, queues the item by topic id under a shared mutex, and
' signals PositionServer. PositionItem binds one topic id to one field of one position and reads
' its first value through FindData.
Imports System.Runtime.InteropServices
Imports SterlingLib


Namespace TaldeDex

''' <summary>
''' One position record; publishing depends on cPositionItems being filled with PositionItem objects
''' keyed by the exact field-name strings used in the setters below.
''' </summary>
<ProgId("TaldeDex.PositionData")> _
<Guid("FD3FA282-97E6-4122-80FB-E9A78CE5EA42")> _
Public Class PositionData
    Private m_strAcct As String = " "
    Private m_strSymbol As String = " "
    Private m_strInstrument As String = " "
    Private m_fClosePrice As Double = 0
    Private m_fDollarsBot As Double = 0
    Private m_fDollarsSld As Double = 0
    Private m_fDollarsSldLong As Double = 0
    Private m_fDollarsSldShort As Double = 0
    Private m_fPositionCost As Double = 0
    Private m_fReal As Double = 0
    ''' <summary>
    ''' Starts at 1 so that valuations multiplying by it give a non-zero result before the first
    ''' update arrives.
    ''' </summary>
    Private m_nSharesPerContract As Integer = 1
    Private m_nBullets As Integer = 0
    Private m_nConversion As Integer = 0

    Private m_nOpeningPosition As Integer = 0
    Private m_nSharesBot As Integer = 0
    Private m_nSharesSld As Integer = 0
    Private m_nSharesSldLong As Integer = 0
    Private m_nSharesSldShort As Integer = 0
    Private m_nTicketsBot As Integer = 0
    Private m_nTicketsSld As Integer = 0
    Private m_nTicketsSldLong As Integer = 0
    Private m_nTicketsSldShort As Integer = 0

    Private m_bMsgSnapShop As Boolean = False
    Private m_bLast As Boolean = False

    Private m_nQtyBot As Integer = 0
    Private m_nQtySld As Integer = 0
    Private m_nQtySldLong As Integer = 0
    Private m_nQtySldShort As Integer = 0
    Private m_nPos As Integer = 0
    Private m_nTrds As Integer = 0
    Private m_fUnreal As Double = 0
    Private m_fDollarsTotalPL As Double = 0
    Private m_fBidPrice As Double
    Private m_fAskPrice As Double
    Private m_fLastPrice As Double = 0
    Private m_fChange As Double = 0
    Private m_fPosAvgPrc As Double = 0
    Private m_fOPP As Double = 0
    Private m_fCurNetLiq As Double = 0

    ''' <summary>
    ''' PositionItem subscriptions keyed by field name such as "nPos"; HandleUpdate and
    ''' RefreshAllData read it, and nothing here adds to it.
    ''' </summary>
    Private m_cPositionItems As New Collection
    ''' <summary>
    ''' Order matters here: strInstrument and strSymbol must be set before any price is fetched,
    ''' because every Get*Price builds its quote key from them, and the counters and fPositionCost
    ''' must be set before the price setters run, since those setters recompute fUnreal from them.
    ''' </summary>
    Public Sub OnPositionUpdate(ByRef structPositionUpdate As structELLEDORPositionUpdate)
        Me.strAcct = structPositionUpdate.bstrAcct
        Me.strInstrument = structPositionUpdate.bstrInstrument
        Me.strSymbol = structPositionUpdate.bstrSym
        ' A zero close price in the update is replaced by the quote's close if a quote exists;
        ' otherwise it stays 0.
        Me.fClosePrice = GetClosePrice(strSymbol, structPositionUpdate.fClosePrice)

        nSharesPerContract = structPositionUpdate.nSharesPerContract
        fDollarsBot = structPositionUpdate.fDollarsBot
        fDollarsSld = structPositionUpdate.fDollarsSld
        fDollarsSldLong = structPositionUpdate.fDollarsSldLong
        fDollarsSldShort = structPositionUpdate.fDollarsSldShort
        fPositionCost = structPositionUpdate.fPositionCost
        fReal = structPositionUpdate.fReal

        nBullets = structPositionUpdate.nBullets
        nConversion = structPositionUpdate.nConversion
        nOpeningPosition = structPositionUpdate.nOpeningPosition
        nSharesBot = structPositionUpdate.nSharesBot
        nSharesSld = structPositionUpdate.nSharesSld
        nSharesSldLong = structPositionUpdate.nSharesSldLong
        nSharesSldShort = structPositionUpdate.nSharesSldShort
        nTicketsBot = structPositionUpdate.nTicketsBot
        nTicketsSld = structPositionUpdate.nTicketsSld
        nTicketsSldLong = structPositionUpdate.nTicketsSldLong
        nTicketsSldShort = structPositionUpdate.nTicketsSldShort

        ' The struct carries these flags as numbers, so any non-zero value counts as True.
        bMsgSnapShop = structPositionUpdate.bMsgSnapShot <> 0
        bLast = structPositionUpdate.bLast <> 0

        ' The nQty fields mirror the share counters, but only these have publishing setters, so
        ' subscribers see quantities through them.
        nQtyBot = Me.nSharesBot
        nQtySld = nSharesSld
        nQtySldLong = Me.nSharesSldLong
        nQtySldShort = Me.nSharesSldShort

        ' Net position counts the opening position as well: 300 bought, 100 sold and an opening 50
        ' give nPos = 250.
        nPos = nSharesBot - nSharesSld + nOpeningPosition
        nTrds = nTicketsBot + nTicketsSld

        ' Each of these setters recomputes fUnreal immediately using the partner price still held
        ' from earlier, so the intermediate values can be stale; the block below sets the final
        ' fUnreal once all three prices are fresh.
        fBidPrice = GetBidPrice(strSymbol)
        fAskPrice = GetAskPrice(strSymbol)
        fLastPrice = GetLastPrice(strSymbol)

        ' Recomputed here because the fClosePrice setter above ran against the previous last
        ' price.
        fChange = fLastPrice - fClosePrice
        fOPP = fClosePrice

        ' Instruments "O" and "X" are valued at the bid/ask midpoint, others at the last price.
        ' For example, nPos 2, bid 1.00, ask 1.20, 100 shares per contract and cost -200 give 2 *
        ' 1.10 * 100 - 200 = 20.
        If m_strInstrument = "O" Or m_strInstrument = "X" Then
            fUnreal = nPos * ((fBidPrice + fAskPrice) / 2) * nSharesPerContract + fPositionCost
        Else
            fUnreal = nPos * fLastPrice * nSharesPerContract + fPositionCost
        End If

        fDollarsTotalPL = fReal + fUnreal
        ' fPositionCost has the opposite sign to the position, so dividing by -nPos yields a
        ' positive price: long 100 with cost -5000 gives 50, and short 100 (nPos -100) with cost
        ' 5000 also gives 50. The zero check keeps a flat position from producing an infinite or
        ' NaN average.
        If (nPos <> 0) Then
            fPosAvgPrc = fPositionCost / -nPos
        Else
            fPosAvgPrc = 0
        End If

    End Sub
    ''' <summary>
    ''' The argument is not read; the formula uses the field, which the fBidPrice setter has already
    ''' written before calling here. Non-midpoint instruments are left unchanged, since bid alone
    ''' does not move their valuation.
    ''' </summary>
    Public Sub UpdateOnBidPriceChange(ByVal fBidPrice As Double)
        If m_strInstrument = "O" Or m_strInstrument = "X" Then
            fUnreal = nPos * ((Me.fBidPrice + fAskPrice) / 2) * nSharesPerContract + fPositionCost
            fDollarsTotalPL = fReal + fUnreal
        End If
    End Sub
    ''' <summary>
    ''' Same as the bid handler, but triggered by the fAskPrice setter and reading the field it has
    ''' just written.
    ''' </summary>
    Public Sub UpdateOnAskPriceChange(ByVal fAskPrice As Double)
        If m_strInstrument = "O" Or m_strInstrument = "X" Then
            fUnreal = nPos * ((fBidPrice + Me.fAskPrice) / 2) * nSharesPerContract + fPositionCost
            fDollarsTotalPL = fReal + fUnreal
        End If
    End Sub

    ''' <summary>
    ''' Only instruments not valued at the midpoint are revalued from the last price, but fChange
    ''' and the total are refreshed for every instrument.
    ''' </summary>
    Public Sub UpdateOnLastPriceChange(ByVal fLastPrice As Double)
        If Not (m_strInstrument = "O" Or m_strInstrument = "X") Then
            fUnreal = nPos * Me.fLastPrice * nSharesPerContract + fPositionCost
        End If

        fChange = Me.fLastPrice - fClosePrice
        fDollarsTotalPL = fReal + fUnreal
    End Sub

    ''' <summary>
    ''' Called from the fClosePrice setter after the field is written; the argument is not read.
    ''' fOPP simply follows the close price.
    ''' </summary>
    Public Sub UpdateOnClosePriceChange(ByVal fClosePrice As Double)
        fChange = fLastPrice - Me.fClosePrice
        fOPP = Me.fClosePrice
    End Sub

    ''' <summary>
    ''' The quote key is the symbol, a dot, then "O" for options or "*" for everything else, so "X"
    ''' instruments are looked up under "*". For example, symbol ABC as an option is looked up as
    ''' "ABC.O".
    ''' </summary>
    Public Function GetBidPrice(ByVal strSymbol As String) As Double
        Dim objQuote As QuoteData
        Dim strInstrument As String = "*"
        If Me.strInstrument = "O" Then
            strInstrument = "O"
        End If

        ' With no quote on record the close price stands in, so a freshly loaded position values
        ' at its close.
        If Not (Lookup(cQuotes, strSymbol & "." & strInstrument, objQuote)) Then
            Return fClosePrice
        End If
        Return objQuote.fBidPrice
    End Function

    Public Function GetAskPrice(ByVal strSymbol As String) As Double
        Dim objQuote As QuoteData
        Dim strInstrument As String = "*"
        If Me.strInstrument = "O" Then
            strInstrument = "O"
        End If

        ' Same fallback as the bid: no quote means the close price is returned.
        If Not (Lookup(cQuotes, strSymbol & "." & strInstrument, objQuote)) Then
            Return fClosePrice
        End If
        Return objQuote.fAskPrice
    End Function

    Public Function GetLastPrice(ByVal strSymbol As String) As Double
        Dim objQuote As QuoteData
        Dim strInstrument As String = "*"
        If Me.strInstrument = "O" Then
            strInstrument = "O"
        End If

        If Not (Lookup(cQuotes, strSymbol & "." & strInstrument, objQuote)) Then
            Return fClosePrice
        Else
            ' A last price of 0 means no trade has printed yet, so the close is used instead and
            ' fUnreal and fChange do not collapse toward zero.
            If objQuote.fLastPrice = 0 Then
                Return fClosePrice
            Else
                Return objQuote.fLastPrice
            End If
        End If
    End Function

    ''' <summary>
    ''' Only consults quotes when the given close is 0; a non-zero close from the update always
    ''' wins.
    ''' </summary>
    Public Function GetClosePrice(ByVal strSymbol As String, ByVal fClosePrice As Double) As Double
        If fClosePrice = 0 Then
            Dim objQuote As QuoteData
            Dim strInstrument As String = "*"
            If Me.strInstrument = "O" Then
                strInstrument = "O"
            End If

            ' If no quote exists the returned value is the 0 that was passed in.
            If Lookup(cQuotes, strSymbol & "." & strInstrument, objQuote) Then
                Return objQuote.fClosePrice
            Else
                Return fClosePrice
            End If
        Else
            Return fClosePrice
        End If
    End Function

    ''' <summary>
    ''' Publishes one field change. Nothing happens, and the server is not signalled, unless a
    ''' PositionItem is registered under strType.
    ''' </summary>
    Public Sub HandleUpdate(ByVal strType As String, ByRef objData As Object)
        Dim objItem As PositionItem

        If Lookup(Me.cPositionItems, strType, objItem) Then
            ' The value is stored on the item itself, so a queued entry always carries the newest
            ' value when it is drained.
            objItem.objData = objData
            Dim objItem2 As PositionItem
            ' An item already queued under its topic id is not added twice; several changes before
            ' the server drains the queue produce one entry with the latest objData.
            If Not Lookup(cPositionTopicsForUpdate, CStr(objItem.nTopicID), objItem2) Then
                ' The queue is shared with the server that drains it, so adds happen under mutexPositionTopics.
                mutexPositionTopics.WaitOne()
                cPositionTopicsForUpdate.Add(objItem, CStr(objItem.nTopicID))
                mutexPositionTopics.ReleaseMutex()
            End If

            ' The server is signalled on every change, even when the item was already queued.
            PositionServer.OnELLEDORPositionUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Re-queues every subscribed item with its current objData under its topic-id key, taking the
    ''' mutex around each write, then signals the server once at the end.
    ''' </summary>
    Public Sub RefreshAllData()
        For Each objItem As PositionItem In cPositionItems
            mutexPositionTopics.WaitOne()
            SetAt(cPositionTopicsForUpdate, CStr(objItem.nTopicID), objItem)
            mutexPositionTopics.ReleaseMutex()
        Next objItem
        PositionServer.OnELLEDORPositionUpdate()
    End Sub


    ''' <summary>
    ''' Setters that call HandleUpdate publish immediately on every assignment, even when the value
    ''' is unchanged.
    ''' </summary>
    Public Property strAcct() As String
        Get
            Return m_strAcct
        End Get
        Set(ByVal Value As String)
            m_strAcct = Value

            HandleUpdate("strAcct", m_strAcct)
        End Set
    End Property

    Public Property strSymbol() As String
        Get
            Return m_strSymbol
        End Get
        Set(ByVal Value As String)
            m_strSymbol = Value

            HandleUpdate("strSymbol", m_strSymbol)
        End Set
    End Property

    Public Property nQtyBot() As Integer
        Get
            Return m_nQtyBot
        End Get
        Set(ByVal Value As Integer)
            m_nQtyBot = Value

            HandleUpdate("nQtyBot", m_nQtyBot)
        End Set
    End Property

    Public Property nQtySld() As Integer
        Get
            Return m_nQtySld
        End Get
        Set(ByVal Value As Integer)
            m_nQtySld = Value

            HandleUpdate("nQtySld", m_nQtySld)
        End Set
    End Property

    ''' <summary>
    ''' Besides publishing, the close price drives fChange and fOPP through
    ''' UpdateOnClosePriceChange, which themselves publish.
    ''' </summary>
    Public Property fClosePrice() As Double
        Get
            Return m_fClosePrice
        End Get
        Set(ByVal Value As Double)
            m_fClosePrice = Value

            HandleUpdate("fClosePrice", m_fClosePrice)

            UpdateOnClosePriceChange(m_fClosePrice)
        End Set
    End Property

    Public Property nPos() As Integer
        Get
            Return m_nPos
        End Get
        Set(ByVal Value As Integer)
            m_nPos = Value

            HandleUpdate("nPos", m_nPos)
        End Set
    End Property

    Public Property fUnreal() As Double
        Get
            Return m_fUnreal
        End Get
        Set(ByVal Value As Double)
            ' Values within 1e-6 of zero are snapped to 0, so floating-point residue such as
            ' -2E-12 from a closed position is published as a clean zero.
            If Math.Abs(Value) < 0.000001 Then
                Value = 0
            End If

            m_fUnreal = Value

            HandleUpdate("fUnreal", m_fUnreal)
        End Set
    End Property

    Public Property fReal() As Double
        Get
            Return m_fReal
        End Get
        Set(ByVal Value As Double)
            m_fReal = Value

            HandleUpdate("fReal", m_fReal)
        End Set
    End Property

    Public Property nTrds() As Integer
        Get
            Return m_nTrds
        End Get
        Set(ByVal Value As Integer)
            m_nTrds = Value

            HandleUpdate("nTrds", m_nTrds)
        End Set
    End Property

    Public Property fDollarsBot() As Double
        Get
            Return m_fDollarsBot
        End Get
        Set(ByVal Value As Double)
            m_fDollarsBot = Value

            HandleUpdate("fDollarsBot", m_fDollarsBot)
        End Set
    End Property

    Public Property fDollarsSld() As Double
        Get
            Return m_fDollarsSld
        End Get
        Set(ByVal Value As Double)
            m_fDollarsSld = Value

            HandleUpdate("fDollarsSld", m_fDollarsSld)
        End Set
    End Property

    Public Property fDollarsSldLong() As Double
        Get
            Return m_fDollarsSldLong
        End Get
        Set(ByVal Value As Double)
            m_fDollarsSldLong = Value

            HandleUpdate("fDollarsSldLong", m_fDollarsSldLong)
        End Set
    End Property

    Public Property fDollarsSldShort() As Double
        Get
            Return m_fDollarsSldShort
        End Get
        Set(ByVal Value As Double)
            m_fDollarsSldShort = Value

            HandleUpdate("fDollarsSldShort", m_fDollarsSldShort)
        End Set
    End Property

    Public Property nQtySldLong() As Integer
        Get
            Return m_nQtySldLong
        End Get
        Set(ByVal Value As Integer)
            m_nQtySldLong = Value

            HandleUpdate("nQtySldLong", m_nQtySldLong)
        End Set
    End Property

    Public Property nQtySldShort() As Integer
        Get
            Return m_nQtySldShort
        End Get
        Set(ByVal Value As Integer)
            m_nQtySldShort = Value

            HandleUpdate("nQtySldShort", m_nQtySldShort)
        End Set
    End Property

    Public Property fDollarsTotalPL() As Double
        Get
            Return m_fDollarsTotalPL
        End Get
        Set(ByVal Value As Double)
            ' Same snapping as fUnreal, applied to the total after fReal and fUnreal are added.
            If Math.Abs(Value) < 0.000001 Then
                Value = 0
            End If
            m_fDollarsTotalPL = Value

            HandleUpdate("fDollarsTotalPL", m_fDollarsTotalPL)
        End Set
    End Property

    Public Property nOpeningPosition() As Integer
        Get
            Return m_nOpeningPosition
        End Get
        Set(ByVal Value As Integer)
            m_nOpeningPosition = Value

            HandleUpdate("nOpeningPosition", m_nOpeningPosition)
        End Set
    End Property

    ''' <summary>
    ''' Setting the last price publishes it and then revalues fUnreal, fChange and the total, each
    ''' of which publishes in turn.
    ''' </summary>
    Public Property fLastPrice() As Double
        Get
            Return m_fLastPrice
        End Get
        Set(ByVal Value As Double)
            m_fLastPrice = Value

            HandleUpdate("fLastPrice", m_fLastPrice)

            UpdateOnLastPriceChange(m_fLastPrice)
        End Set
    End Property

    Public Property fChange() As Double
        Get
            Return m_fChange
        End Get
        Set(ByVal Value As Double)
            m_fChange = Value

            HandleUpdate("fChange", m_fChange)
        End Set
    End Property

    Public Property fPosAvgPrc() As Double
        Get
            Return m_fPosAvgPrc
        End Get
        Set(ByVal Value As Double)
            ' Same near-zero snapping, so a division that leaves tiny residue is shown as 0.
            If Math.Abs(Value) < 0.000001 Then
                Value = 0
            End If

            m_fPosAvgPrc = Value

            HandleUpdate("fPosAvgPrc", m_fPosAvgPrc)
        End Set
    End Property

    Public Property fOPP() As Double
        Get
            Return m_fOPP
        End Get
        Set(ByVal Value As Double)
            m_fOPP = Value

            HandleUpdate("fOPP", m_fOPP)
        End Set
    End Property

    Public Property fCurNetLiq() As Double
        Get
            Return m_fCurNetLiq
        End Get
        Set(ByVal Value As Double)
            m_fCurNetLiq = Value

            HandleUpdate("fCurNetLiq", m_fCurNetLiq)
        End Set
    End Property


    ''' <summary>
    ''' The properties from here on store their value without publishing; subscribers learn of them
    ''' only through the derived fields computed from them.
    ''' </summary>
    Public Property fPositionCost() As Double
        Get
            Return m_fPositionCost
        End Get
        Set(ByVal Value As Double)
            m_fPositionCost = Value
        End Set
    End Property

    Public Property strInstrument() As String
        Get
            Return m_strInstrument
        End Get
        Set(ByVal Value As String)
            m_strInstrument = Value
        End Set
    End Property

    Public Property nBullets() As Integer
        Get
            Return m_nBullets
        End Get
        Set(ByVal Value As Integer)
            m_nBullets = Value
        End Set
    End Property

    Public Property nConversion() As Integer
        Get
            Return m_nConversion
        End Get
        Set(ByVal Value As Integer)
            m_nConversion = Value
        End Set
    End Property

    Public Property nSharesPerContract() As Integer
        Get
            Return m_nSharesPerContract
        End Get
        Set(ByVal Value As Integer)
            ' A zero contract size from the feed is stored as 1, keeping the valuation multipliers
            ' from zeroing fUnreal.
            If (Value = 0) Then
                Value = 1
            End If
            m_nSharesPerContract = Value
        End Set
    End Property

    Public Property nSharesBot() As Integer
        Get
            Return m_nSharesBot
        End Get
        Set(ByVal Value As Integer)
            m_nSharesBot = Value
        End Set
    End Property

    Public Property nSharesSld() As Integer
        Get
            Return m_nSharesSld
        End Get
        Set(ByVal Value As Integer)
            m_nSharesSld = Value
        End Set
    End Property

    Public Property nSharesSldLong() As Integer
        Get
            Return m_nSharesSldLong
        End Get
        Set(ByVal Value As Integer)
            m_nSharesSldLong = Value
        End Set
    End Property

    Public Property nSharesSldShort() As Integer
        Get
            Return m_nSharesSldShort
        End Get
        Set(ByVal Value As Integer)
            m_nSharesSldShort = Value
        End Set
    End Property

    Public Property nTicketsBot() As Integer
        Get
            Return m_nTicketsBot
        End Get
        Set(ByVal Value As Integer)
            m_nTicketsBot = Value
        End Set
    End Property

    Public Property nTicketsSld() As Integer
        Get
            Return m_nTicketsSld
        End Get
        Set(ByVal Value As Integer)
            m_nTicketsSld = Value
        End Set
    End Property

    Public Property nTicketsSldLong() As Integer
        Get
            Return m_nTicketsSldLong
        End Get
        Set(ByVal Value As Integer)
            m_nTicketsSldLong = Value
        End Set
    End Property

    Public Property nTicketsSldShort() As Integer
        Get
            Return m_nTicketsSldShort
        End Get
        Set(ByVal Value As Integer)
            m_nTicketsSldShort = Value
        End Set
    End Property

    Public Property bMsgSnapShop() As Boolean
        Get
            Return m_bMsgSnapShop
        End Get
        Set(ByVal Value As Boolean)
            m_bMsgSnapShop = Value
        End Set
    End Property

    Public Property bLast() As Boolean
        Get
            Return m_bLast
        End Get
        Set(ByVal Value As Boolean)
            m_bLast = Value
        End Set
    End Property


    ''' <summary>
    ''' Replacing this collection changes which subscriptions HandleUpdate and RefreshAllData will
    ''' find.
    ''' </summary>
    Public Property cPositionItems() As Collection
        Get
            Return m_cPositionItems
        End Get
        Set(ByVal Value As Collection)
            m_cPositionItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Bid and ask are not published themselves; their setters only trigger the midpoint
    ''' revaluation.
    ''' </summary>
    Public Property fBidPrice() As Double
        Get
            Return m_fBidPrice
        End Get
        Set(ByVal Value As Double)
            m_fBidPrice = Value

            UpdateOnBidPriceChange(m_fBidPrice)
        End Set
    End Property

    Public Property fAskPrice() As Double
        Get
            Return m_fAskPrice
        End Get
        Set(ByVal Value As Double)
            m_fAskPrice = Value

            UpdateOnAskPriceChange(m_fAskPrice)
        End Set
    End Property
End Class

''' <summary>
''' One subscription: a topic id tied to one field (strType) of the position for a symbol,
''' instrument and account, holding the latest value to send.
''' </summary>
<ProgId("TaldeDex.PositionItem")> _
<Guid("B50E767A-8F9B-4B10-A19E-DE2A0A76A9F6")> _
Public Class PositionItem
    Private m_strSymbol As String
    Private m_strInst As String
    Private m_strAccount As String
    Private m_strType As String
    Private m_nTopicID As Integer
    Private m_objData As Object = New Object
    ''' <summary>
    ''' The value is filled in at construction, so a new subscription has data before the first
    ''' update arrives.
    ''' </summary>
    Public Sub New(ByVal strSymbol As String, ByVal strInst As String, ByVal strAccount As String, ByVal strType As String, ByVal nID As Integer)
        m_strSymbol = strSymbol
        m_strInst = strInst
        m_strType = strType
        m_nTopicID = nID
        m_strAccount = strAccount
        ' FindData returns Nothing when the position is not yet known or the field name is not
        ' recognised; later HandleUpdate calls then supply the value.
        m_objData = FindData(strSymbol, strInst, strAccount, strType)

    End Sub

    Public Property strSymbol() As String
        Get
            Return m_strSymbol
        End Get
        Set(ByVal Value As String)
            m_strSymbol = Value
        End Set
    End Property

    Public Property strInst() As String
        Get
            Return m_strInst
        End Get
        Set(ByVal Value As String)
            m_strInst = Value

        End Set
    End Property

    Public Property strAccount() As String
        Get
            Return m_strAccount
        End Get
        Set(ByVal Value As String)
            m_strAccount = Value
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
    ''' Positions are found in two levels: cPositionMap keyed by symbol and instrument, then an
    ''' inner collection keyed by account. The Select covers every field name that HandleUpdate
    ''' publishes, so strType must match those strings exactly, including case.
    ''' </summary>
    Public Function FindData(ByVal strSymbol As String, ByVal strInst As String, ByVal strAccount As String, ByVal strType As String) As Object
        Dim cAcctPositions As Collection
        Dim objPosition As PositionData

        ' The outer key joins symbol and instrument with an underscore; for example, symbol ABC
        ' with instrument "O" is looked up as "ABC_O".
        If Lookup(cPositionMap, strSymbol & "_" & strInst, cAcctPositions) Then
            If Lookup(cAcctPositions, strAccount, objPosition) Then
                Select Case strType
                    Case "strSymbol"
                        Return objPosition.strSymbol
                    Case "strAcct"
                        Return objPosition.strAcct
                    Case "fDollarsBot"
                        Return objPosition.fDollarsBot
                    Case "fDollarsSld"
                        Return objPosition.fDollarsSld
                    Case "fDollarsSldLong"
                        Return objPosition.fDollarsSldLong
                    Case "fDollarsSldShort"
                        Return objPosition.fDollarsSldShort
                    Case "fReal"
                        Return objPosition.fReal
                    Case "nOpeningPosition"
                        Return objPosition.nOpeningPosition
                    Case "nQtyBot"
                        Return objPosition.nQtyBot
                    Case "nQtySld"
                        Return objPosition.nQtySld
                    Case "nQtySldLong"
                        Return objPosition.nQtySldLong
                    Case "nQtySldShort"
                        Return objPosition.nQtySldShort
                    ' These two share counters have no publishing setter, so HandleUpdate never
                    ' refreshes topics bound to them; they keep the value read here.
                    Case "nSharesSldLong"
                        Return objPosition.nSharesSldLong
                    Case "nSharesSldShort"
                        Return objPosition.nSharesSldShort
                    Case "nPos"
                        Return objPosition.nPos
                    Case "nTrds"
                        Return objPosition.nTrds
                    Case "fUnreal"
                        Return objPosition.fUnreal
                    Case "fDollarsTotalPL"
                        Return objPosition.fDollarsTotalPL
                    Case "fLastPrice"
                        Return objPosition.fLastPrice
                    Case "fClosePrice"
                        Return objPosition.fClosePrice
                    Case "fChange"
                        Return objPosition.fChange
                    Case "fPosAvgPrc"
                        Return objPosition.fPosAvgPrc
                    Case "fOPP"
                        Return objPosition.fOPP
                    Case "fCurNetLiq"
                        Return objPosition.fCurNetLiq
                End Select

            End If
        End If
        ' Reached when the symbol, account or field name is not found.
        Return Nothing
    End Function


End Class

End Namespace
