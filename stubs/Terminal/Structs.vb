' Stand-in for the record types of the terminal's COM library. The terminal sends
' them to the add-in as the XML that XmlSerializer writes for them, so the field names here are the
' element names in that XML, and the names the data files use. Flags are integers, nonzero is true.

''' <summary>
''' A full quote, sent once per registered symbol and exchange.
''' </summary>
Public Structure structELLEDORQuoteSnap
    Public bstrSymbol As String
    Public bstrExch As String
    Public bstrAskExch As String
    Public bstrBbo As String
    Public bstrBidExch As String
    Public bstrCompanyName As String
    Public bstrCusip As String
    Public bstrExDivDate As String
    Public bstrLastExch As String
    Public bstrListingExch As String
    Public bstrTradeCondition As String
    Public bstrUpdateTime As String

    Public f52WeekHigh As Double
    Public f52WeekLow As Double
    Public fAskPrice As Double
    Public fBeta As Double
    Public fBidPrice As Double
    Public fClosePrice As Double
    Public fDivAmt As Double
    Public fEps As Double
    Public fHighPrice As Double
    Public fLastPrice As Double
    Public fLowPrice As Double
    Public fOpenPrice As Double
    Public fVwap As Double

    Public nAskSize As Integer
    Public nAvgVolume As Integer
    Public nBidSize As Integer
    Public nCumVolume As Integer
    Public nDivFreq As Integer
    Public nLastSize As Integer
    Public nQuoteCondition As Integer
    Public nSharesOutstanding As Integer
    Public nSpCode As Integer
End Structure

''' <summary>
''' A change to a quote. A market data (MDX) update carries only the symbol and the indicator or
''' imbalance fields.
''' </summary>
Public Structure structELLEDORQuoteUpdate
    Public bstrSymbol As String
    Public bstrExch As String
    Public bstrAskExch As String
    Public bstrBbo As String
    Public bstrBidExch As String
    Public bstrLastExch As String
    Public bstrTradeCondition As String
    Public bstrUpdateTime As String

    Public fAskPrice As Double
    Public fBidPrice As Double
    Public fHighPrice As Double
    Public fLastPrice As Double
    Public fLowPrice As Double
    Public fOpenPrice As Double
    Public fVwap As Double

    Public nAskSize As Integer
    Public nBidSize As Integer
    Public nCumVolume As Integer
    Public nLastSize As Integer
    Public nQuoteCondition As Integer

    Public bValidIndicators As Integer
    Public fIndicatorHigh As Double
    Public fIndicatorLow As Double
    Public nMdxMsgType As Integer
    Public nImbalance As Integer
End Structure

''' <summary>
''' One account's position in one symbol and instrument (E equity, O option, X future).
''' </summary>
Public Structure structELLEDORPositionUpdate
    Public bstrSym As String
    Public bstrInstrument As String
    Public bstrAcct As String

    Public fClosePrice As Double
    Public fDollarsBot As Double
    Public fDollarsSld As Double
    Public fDollarsSldLong As Double
    Public fDollarsSldShort As Double
    Public fPositionCost As Double
    Public fReal As Double

    Public nSharesPerContract As Integer
    Public nBullets As Integer
    Public nConversion As Integer
    Public nOpeningPosition As Integer
    Public nSharesBot As Integer
    Public nSharesSld As Integer
    Public nSharesSldLong As Integer
    Public nSharesSldShort As Integer
    Public nTicketsBot As Integer
    Public nTicketsSld As Integer
    Public nTicketsSldLong As Integer
    Public nTicketsSldShort As Integer

    Public bMsgSnapShot As Integer
    Public bLast As Integer
End Structure

''' <summary>
''' A market data (MDX) registration: empty exchanges and message types mean all of them.
''' </summary>
Public Structure structELLEDORMdxRegEx
    Public bReg As Integer
    Public bAllSyms As Integer
    Public bNewOnly As Integer
    Public bstrExchanges As String
    Public bstrMsgTypes As String
End Structure
