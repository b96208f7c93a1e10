Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Threading

Namespace TaldeDex
<System.Runtime.InteropServices.Guid("53312f04-E957-4921-91FB-2AFFC180EECD"), System.Runtime.InteropServices.ProgId("TaldeDex.Global")>
Module RtdGlobal

    Public ExcelHandle As ExcelHandleClass


    Public Const SWP_NOMOVE = 2
    Public Const SWP_NOSIZE = 1
    Public Const HWND_TOPMOST = -1
    Public Const HWND_TOP = 0
    ''' <summary>
    ''' Flags value 3 keeps the window's position and size, so SetWindowPos only changes its
    ''' z-order.
    ''' </summary>
    Public Const FLAGS = SWP_NOMOVE Or SWP_NOSIZE

    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    'Global variables
    Public bRTDEnabled As Boolean = False
    Public bThrottleOnIdle As Boolean = False
    Public ELLEDORApp As SterlingLib.ELLEDORApp
    Public WithEvents ELLEDORPosition As SterlingLib.ELLEDORPosition
    Public WithEvents ELLEDORQuote As SterlingLib.ELLEDORQuote
    Public PositionServer As PositionServerClass
    Public QuoteServer As QuoteServerClass

    'Form references to maintian uniqueness
    Public formAbout As About
    Public formQuoteLink As QuoteLink
    Public formPositionLink As PositionLink
    Public formNewPositionSettings As NewPositionSettings
    Public formDragDropSettings As DragDropSettings
    Public formSettings As Settings

    'Collection to refences currently loaded forms. 
    Public cCurrentForms As New Collection

    'Columns to be used in Insert QuoteLink
    Public cQuoteLinkColumns As New Collection

    'Columns to be used in Insert PositionLink
    Public cPositionLinkColumns As New Collection

    'Columns to be used in Drag and Drop of Quotes
    Public cDragDropQuoteColumns As New Collection

    'Columns to be used in Drag and Drop of Positions
    Public cDragDropPositionColumns As New Collection

    'Quote and Position maps
    Public cQuotes As New Collection
    Public cQuoteItems As New Collection
    Public cPositionMap As New Collection
    Public cPositionItems As New Collection

    'Collection are used hold the RTD topics to update
    Public cQuoteTopicsForUpdate As New Collection
    Public cPositionTopicsForUpdate As New Collection

    'Collection is used to hold the number of symbol.*
    'subscriptions.  Indeterminate high and low subscriptions
    'take priority over the standard subscriptions
    Public cMDXSymbols As New Collection
    Public cIndHighMap As New Collection
    Public cIndLowMap As New Collection
    Public cImbalanceMap As New Collection

    'Related to cMDXSymbols, this collection contains all the snaps
    'requested
    Public cRequestedSnap As New Collection

    'Global variable.  Need to set if we have requested the 
    'MDX data.  If subscribing to a symbol like AOL.*, we need
    'to enable the link.  We should only need to do this once
    'per load of excel.
    Public bRegisteredForMDX As Boolean = False

    'cPositionSymAcct will determine if the request for 
    'a position has been made
    Public cPositionSymAcct As New Collection

    'cLoadedPositions will determine if the request
    'for a position has already been placed
    Public cLoadedPositions As New Collection

    'bErrorNotified will determine if an error has already
    'been notified to user.  No need to notify more than once.
    Public bErrorNotified As Boolean = False

    'Mutex used for when accessing the collections 
    Public mutexQuoteTopics As New Mutex
    Public mutexPositionTopics As New Mutex


    'Variable used to throttle the number of updates to excel
    Public bUpdateQuotes As Boolean = False

    'Variable to be used when subscribing to positions
    Public bRegisteredForPositions As Boolean = False

    'QuoteLink Dialog Declarations
    '*****************************************
    Public bQuoteLinkHeaders As Boolean

    'QuoteLink Save Data
    Public strQuoteLinkCellRange As String
    Public strQuoteLinkPasteCell As String

    'PositionLink Dialog Declarations
    '*****************************************
    Public bPositionLinkGetAll As Boolean
    Public bPositionLinkHeaders As Boolean
    Public bPositionLinkAddNew As Boolean
    Public strPositionLinkUseText As String


    'PositionLink Save Data
    Public strPositionLinkCellRange As String
    Public strPositionLinkPasteCell As String

    'NewPositionSettings Dialog Declarations
    '*****************************************
    Public bNewPosSettingsInsertLast As Boolean
    Public bNewPosSettingsPasteLast As Boolean
    Public bNewPosSettingsInsertCustom As Boolean
    Public bNewPosSettingsPasteCustom As Boolean
    Public strNewPosSettingsCustomCell As String

    'DragDropSettings Dialog Declarations
    '*****************************************
    Public bDragDropQuoteHeaders As Boolean
    Public bDragDropPositionHeaders As Boolean

    'Menu Title Save Data
    Public strCurMenuTitle As String
    Public strPrevMenuTitle As String


    'Access API functions to load from INI file
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The INI file name is appended directly to this path, so the settings file lives in the
    ''' add-in's base directory.
    ''' </summary>
    Private Function App_Path() As String
        'Get the application path for the add-ins.
        Return System.AppDomain.CurrentDomain.BaseDirectory
    End Function
    ''' <summary>
    ''' The return value is never set, so callers cannot use it to detect a failed write.
    ''' </summary>
    Private Function WriteINIString(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String) As Boolean
        Dim strINIPath As String = App_Path() & "$TaldeDex.ini"
        WritePrivateProfileString(strSection, strKey, strValue, strINIPath)
    End Function
    ''' <summary>
    ''' The buffer holds 64 characters and the call returns the count copied, so values longer than
    ''' 63 characters come back cut short. Left$ drops the unused padding, and a missing key with an
    ''' empty default yields an empty string.
    ''' </summary>
    Private Function ReadINIString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        Dim strReturn As String
        Dim lngResult As Integer
        Dim lngBufferSize As Integer

        ' Must stay equal to lngBufferSize, which tells the API how much of this string it may
        ' fill.
        strReturn = Space$(64)
        lngBufferSize = 64
        Dim strINIPath As String = App_Path() & "$TaldeDex.ini"
        lngResult = GetPrivateProfileString(strSection, strKey, strDefault, strReturn, lngBufferSize, strINIPath)
        ReadINIString = Left$(strReturn, lngResult)
    End Function

    Public Sub LoadINISettings()
        Dim strSection, strDefault, strKey, strReturn As String
        Dim i As Integer

        ' Creates an empty file when none exists, so a first run reads every default given below.
        If System.IO.File.Exists(App_Path() + "$TaldeDex.ini") = False Then
            System.IO.File.CreateText(App_Path() + "$TaldeDex.ini").Close()
        End If

        'Group 1: Symbol and Account Map
        '*****************************************

        'Load the Quote Link dialog values
        Dim strFieldMapQuote() As String = {"Symbol", "Last Price", "Bid Price", "Ask Price", _
            "Change", "%Change", "Last Size", "Bid Size", "Ask Size", "High", "Low", "Open", _
            "Close", "Volume", "Last Time", "Avg Vol", "Ind High", "Ind Low", "Imbalance", "52Wk High", _
            "52Wk Low", "EPS", "PE", "ShrsOut", "Mkt Cap", "Beta", "ExDivDate", _
            "DivFreq", "SpCode", "Cusip", "DivAmt", "VWAP"}

        'Collection to hold the information taken from the registry
        'These settings will be used when PositionLink is executed
        'from the right-click menu without going through the Dialog
        Dim strFieldMapPosition() As String = {"Symbol", "Account", "Qty Bot", "Qty Sld", _
            "Pos", "$Unreal", "$Real", "Trds", "$Bot", "$Sld", "$SldLong", "$SldShort", _
            "QtySldLong", "QtySldShort", "$Total P/L", "Opg Pos", "Last Price", "Close Price", "Change", "PosAvgPrc", "OPP", "$CurNetLiq"}

        'Group 1A: Quote Link Settings
        '*****************************************

        'Load the Quote Link dialog values
        strSection = "QuoteLink"
        ' Any stored value other than "0" marks the column as selected; a missing key falls back
        ' to "0" and leaves it out.
        For i = 0 To strFieldMapQuote.Length - 1
            strKey = strFieldMapQuote(i)
            strDefault = "0"
            strReturn = ReadINIString(strSection, strKey, strDefault)
            If (strReturn <> "0") Then
                ' Collection.Add throws on a key already present, so this expects the column
                ' collections to be empty; loading twice without clearing them raises an error.
                cQuoteLinkColumns.Add(strKey, strKey)
            End If
        Next

        strKey = "QuoteLinkHeaders"
        strDefault = "False"
        bQuoteLinkHeaders = ToBool(ReadINIString(strSection, strKey, strDefault))

        'Group 2: Symbol, Account, and Position Map
        '*****************************************

        'Load the Position Link dialog values
        strSection = "PositionLink"
        For i = 0 To strFieldMapPosition.Length - 1
            strKey = strFieldMapPosition(i)
            strDefault = "0"
            strReturn = ReadINIString(strSection, strKey, strDefault)
            If (strReturn <> "0") Then
                cPositionLinkColumns.Add(strKey, strKey)
            End If
        Next

        strKey = "PositionLinkHeaders"
        strDefault = "False"
        bPositionLinkHeaders = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "PositionLinkGetAll"
        ' A missing key means all positions are fetched.
        strDefault = "True"
        bPositionLinkGetAll = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "PositionLinkAddNew"
        strDefault = "False"
        bPositionLinkAddNew = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "PositionLinkUseText"
        strDefault = "Symbol & Account"
        strPositionLinkUseText = ReadINIString(strSection, strKey, strDefault)

        'Group 3: Drag and Drop Link Settings
        '*****************************************

        'Load the DragDrop Quotes dialog values
        strSection = "DragDropQuotes"
        For i = 0 To strFieldMapQuote.Length - 1
            strKey = strFieldMapQuote(i)
            strDefault = "0"
            strReturn = ReadINIString(strSection, strKey, strDefault)
            If (strReturn <> "0") Then
                cDragDropQuoteColumns.Add(strKey, strKey)
            End If
        Next

        strKey = "DragDropQuoteHeaders"
        strDefault = "False"
        bDragDropQuoteHeaders = ToBool(ReadINIString(strSection, strKey, strDefault))

        'Load the DragDrop Positions dialog values
        strSection = "DragDropPositions"
        For i = 0 To strFieldMapPosition.Length - 1
            strKey = strFieldMapPosition(i)
            strDefault = "0"
            strReturn = ReadINIString(strSection, strKey, strDefault)
            If (strReturn <> "0") Then
                cDragDropPositionColumns.Add(strKey, strKey)
            End If
        Next

        strKey = "DragDropPositionHeaders"
        strDefault = "False"
        bDragDropPositionHeaders = ToBool(ReadINIString(strSection, strKey, strDefault))

        'Group 4: Insert New Position Settings
        '*****************************************

        strSection = "NewPositionsSettings"

        strKey = "NewPosSettingsInsertLast"
        strDefault = "True"
        bNewPosSettingsInsertLast = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "NewPosSettingsPasteLast"
        strDefault = "False"
        bNewPosSettingsPasteLast = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "NewPosSettingsInsertCustom"
        strDefault = "False"
        bNewPosSettingsInsertCustom = ToBool(ReadINIString(strSection, strKey, strDefault))

        strKey = "NewPosSettingsPasteCustom"
        strDefault = "False"
        bNewPosSettingsPasteCustom = ToBool(ReadINIString(strSection, strKey, strDefault))

        ' The key name differs from the variable's prefix; SaveINISettings writes the same key,
        ' and both must change together.
        strKey = "NewPositionSettingsCustomCell"
        strDefault = ""
        strNewPosSettingsCustomCell = ReadINIString(strSection, strKey, strDefault)

        'Group 5: Menu Title Save
        '*****************************************

        strSection = "Title"

        ' The title saved on exit comes from strCurMenuTitle and is read back here as the previous
        ' title.
        strKey = "PreviousTitle"
        strDefault = "TaldeDex"
        strPrevMenuTitle = ReadINIString(strSection, strKey, strDefault)

    End Sub

    Public Sub SaveINISettings()
        Dim strSection, strDefault, strKey, strReturn As String
        Dim i As Integer

        If System.IO.File.Exists(App_Path() + "$TaldeDex.ini") = False Then
            System.IO.File.CreateText(App_Path() + "$TaldeDex.ini").Close()
        End If

        'Group 1: Symbol and Account Map
        '*****************************************

        'Save the Quote Link dialog values
        Dim strFieldMapQuote() As String = {"Symbol", "Last Price", "Bid Price", "Ask Price", _
            "Change", "%Change", "Last Size", "Bid Size", "Ask Size", "High", "Low", "Open", _
            "Close", "Volume", "Last Time", "Avg Vol", "Ind High", "Ind Low", "Imbalance", "52Wk High", _
            "52Wk Low", "EPS", "PE", "ShrsOut", "Mkt Cap", "Beta", "ExDivDate", _
            "DivFreq", "SpCode", "Cusip", "DivAmt", "VWAP"}

        'These settings will be used when PositionLink is executed
        'from the right-click menu without going through the Dialog
        Dim strFieldMapPosition() As String = {"Symbol", "Account", "Qty Bot", "Qty Sld", _
            "Pos", "$Unreal", "$Real", "Trds", "$Bot", "$Sld", "$SldLong", "$SldShort", _
            "QtySldLong", "QtySldShort", "$Total P/L", "Opg Pos", "Last Price", "Close Price", "Change", "PosAvgPrc", "OPP", "$CurNetLiq"}

        'Group 1A: Quote Link Settings
        '*****************************************

        'Save the Quote Link dialog values
        strSection = "QuoteLink"
        For i = 0 To strFieldMapQuote.Length - 1
            strKey = strFieldMapQuote(i)
            strDefault = "0"
            ' Columns are written as "1" or "0", which is what LoadINISettings tests against.
            If Lookup(cQuoteLinkColumns, strKey, strReturn) Then
                strDefault = "1"
            End If
            WriteINIString(strSection, strKey, strDefault)
        Next

        strKey = "QuoteLinkHeaders"
        ' With Option Strict Off the Boolean becomes "True" or "False", a form ToBool reads back.
        WriteINIString(strSection, strKey, bQuoteLinkHeaders)

        'Group 2: Symbol, Account, and Position Map
        '*****************************************

        'Save the Position Link dialog values
        strSection = "PositionLink"
        For i = 0 To strFieldMapPosition.Length - 1
            strKey = strFieldMapPosition(i)
            strDefault = "0"
            If Lookup(cPositionLinkColumns, strKey, strReturn) Then
                strDefault = "1"
            End If
            WriteINIString(strSection, strKey, strDefault)
        Next

        strKey = "PositionLinkHeaders"
        WriteINIString(strSection, strKey, bPositionLinkHeaders)

        strKey = "PositionLinkGetAll"
        WriteINIString(strSection, strKey, bPositionLinkGetAll)

        strKey = "PositionLinkAddNew"
        WriteINIString(strSection, strKey, bPositionLinkAddNew)

        strKey = "PositionLinkUseText"
        WriteINIString(strSection, strKey, strPositionLinkUseText)

        'Group 3: Drag and Drop Link Settings
        '*****************************************

        'Save the DragDrop Quotes dialog values
        strSection = "DragDropQuotes"
        For i = 0 To strFieldMapQuote.Length - 1
            strKey = strFieldMapQuote(i)
            strDefault = "0"
            If Lookup(cDragDropQuoteColumns, strKey, strReturn) Then
                strDefault = "1"
            End If
            WriteINIString(strSection, strKey, strDefault)
        Next

        strKey = "DragDropQuoteHeaders"
        WriteINIString(strSection, strKey, bDragDropQuoteHeaders)

        'Save the DragDrop Positions dialog values
        strSection = "DragDropPositions"
        For i = 0 To strFieldMapPosition.Length - 1
            strKey = strFieldMapPosition(i)
            strDefault = "0"
            If Lookup(cDragDropPositionColumns, strKey, strReturn) Then
                strDefault = "1"
            End If
            WriteINIString(strSection, strKey, strDefault)
        Next

        strKey = "DragDropPositionHeaders"
        WriteINIString(strSection, strKey, bDragDropPositionHeaders)

        'Group 4: Insert New Position Settings
        '*****************************************

        strSection = "NewPositionsSettings"

        strKey = "NewPosSettingsInsertLast"
        WriteINIString(strSection, strKey, bNewPosSettingsInsertLast)

        strKey = "NewPosSettingsPasteLast"
        WriteINIString(strSection, strKey, bNewPosSettingsPasteLast)

        strKey = "NewPosSettingsInsertCustom"
        WriteINIString(strSection, strKey, bNewPosSettingsInsertCustom)

        strKey = "NewPosSettingsPasteCustom"
        WriteINIString(strSection, strKey, bNewPosSettingsPasteCustom)

        strKey = "NewPositionSettingsCustomCell"
        WriteINIString(strSection, strKey, strNewPosSettingsCustomCell)

        'Group 5: Menu Title Save
        '*****************************************

        strSection = "Title"

        strKey = "PreviousTitle"
        ' The current title is stored here and becomes strPrevMenuTitle on the next load.
        WriteINIString(strSection, strKey, strCurMenuTitle)

    End Sub

    Function ToBool(ByVal strValue As String) As Boolean
        ' Comparison is case sensitive: "true" or "TRUE" count as False.
        If strValue = "True" Or strValue = "1" Then
            ToBool = True
        Else
            ToBool = False
        End If
    End Function

    Public Sub OnConnectionError()
        ' Shows the message at most once per session; later errors are silent until the flag is
        ' cleared.
        If (bErrorNotified = False) Then
            MsgBox("An error has occured in the RTD component.  Please ensure that you have a valid " + vbNewLine + _
                "ActiveX connection.  Save your data and restart Excel.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
            bErrorNotified = True
        End If
    End Sub

    Public Sub TraceFile(ByVal output As String)
        Dim sw As StreamWriter
        Dim fs As FileStream

        ' Appends one line per call, so the file grows until CreateTraceFile empties it.
        If System.IO.File.Exists("C:\TraceFile.txt") = False Then
            System.IO.File.CreateText("C:\TraceFile.txt").Close()
        End If

        fs = New FileStream("C:\TraceFile.txt", FileMode.Append)
        sw = New StreamWriter(fs)
        sw.WriteLine(output)
        sw.Close()
    End Sub


    ''' <summary>
    ''' Leaves an empty trace file whether or not one existed.
    ''' </summary>
    Public Sub CreateTraceFile()
        If System.IO.File.Exists("C:\TraceFile.txt") Then
            System.IO.File.Delete("C:\TraceFile.txt")
            System.IO.File.Create("C:\TraceFile.txt").Close()
        Else
            System.IO.File.Create("C:\TraceFile.txt").Close()
        End If
    End Sub

    ''' <summary>
    ''' ExcelHandle is told first, while the ELLEDOR references are still set; all three are then
    ''' released and RTD is marked off.
    ''' </summary>
    Private Sub ELLEDORQuote_OnELLEDORShutdown() Handles ELLEDORQuote.OnELLEDORShutdown
        'Release the ELLEDOR reference to application
        ExcelHandle.OnELLEDORShutdown()

        ELLEDORQuote = Nothing
        ELLEDORPosition = Nothing
        ELLEDORApp = Nothing

        bRTDEnabled = False
    End Sub

    Private Sub ELLEDORQuote_OnELLEDORQuoteSnapXML(ByRef bstrQuote As String) Handles ELLEDORQuote.OnELLEDORQuoteSnapXML
        Dim QuoteMap As QuoteData
        Dim bExists As Boolean
        Dim peKey As String
        Dim quoteSnap As SterlingLib.structELLEDORQuoteSnap

        'New Way to De-serialize from an, XML String
        Dim xSerial As New XmlSerializer(GetType(SterlingLib.structELLEDORQuoteSnap))
        'Convert String to StringReader object
        Dim xString As New StringReader(bstrQuote)
        'Cast the string into the custom structure
        quoteSnap = CType(xSerial.Deserialize(xString), SterlingLib.structELLEDORQuoteSnap)
        'Close the StringReader object
        xString.Close()

        ' Quotes are keyed by symbol and exchange, e.g. "ABC" and "Q" give "ABC.Q".
        peKey = quoteSnap.bstrSymbol & "." & quoteSnap.bstrExch

        ' Market data registration is done once, on the first snap, for all symbols with no
        ' exchange or message type filter.
        If (bRegisteredForMDX = False) Then
            Dim mdxRegEx As SterlingLib.structELLEDORMdxRegEx
            mdxRegEx.bReg = True
            mdxRegEx.bAllSyms = True
            mdxRegEx.bNewOnly = False
            mdxRegEx.bstrExchanges = ""
            mdxRegEx.bstrMsgTypes = ""
            ELLEDORQuote.RegisterMdxEx(mdxRegEx)
            bRegisteredForMDX = True
        End If

        ' The first snap or update for a key creates its QuoteData; later ones reuse it.
        bExists = Lookup(cQuotes, peKey, QuoteMap)
        If bExists = False Then
            QuoteMap = New QuoteData()

            'Add the QuoteMap to the cQuotes collection
            cQuotes.Add(QuoteMap, peKey)

        End If

        QuoteMap.OnQuoteSnap(quoteSnap)

    End Sub

    Private Sub ELLEDORQuote_OnELLEDORQuoteUpdateXML(ByRef bstrQuote As String) Handles ELLEDORQuote.OnELLEDORQuoteUpdateXML
        Dim QuoteMap As QuoteData
        Dim bExists As Boolean
        Dim peKey As String
        Dim quoteUpdate As SterlingLib.structELLEDORQuoteUpdate
        Dim dHigh, dLow, dImbalance As Double

        'New Way to De-serialize from an, XML String
        Dim xSerial As New XmlSerializer(GetType(SterlingLib.structELLEDORQuoteUpdate))
        'Convert String to StringReader object
        Dim xString As New StringReader(bstrQuote)
        'Cast the string into the custom structure
        quoteUpdate = CType(xSerial.Deserialize(xString), SterlingLib.structELLEDORQuoteUpdate)
        'Close the StringReader object
        xString.Close()

        peKey = quoteUpdate.bstrSymbol & "." & quoteUpdate.bstrExch

        ' Indicator updates are routed to the "SYM.*" entry rather than the per-exchange one, and
        ' the latest high and low replace any earlier values per symbol.
        If (quoteUpdate.bValidIndicators <> 0) Then
            peKey = quoteUpdate.bstrSymbol & ".*"
            dHigh = quoteUpdate.fIndicatorHigh
            dLow = quoteUpdate.fIndicatorLow

            SetAt(cIndHighMap, quoteUpdate.bstrSymbol, dHigh)
            SetAt(cIndLowMap, quoteUpdate.bstrSymbol, dLow)

            SetAt(cMDXSymbols, quoteUpdate.bstrSymbol, quoteUpdate.bstrSymbol)

        End If

        ' Message types 1 and 2 carry an imbalance; like indicators, they go to the "SYM.*" entry.
        ' When both branches apply, the key is still "SYM.*".
        If (quoteUpdate.nMdxMsgType = 1 Or quoteUpdate.nMdxMsgType = 2) Then
            peKey = quoteUpdate.bstrSymbol & ".*"
            dImbalance = quoteUpdate.nImbalance

            SetAt(cImbalanceMap, quoteUpdate.bstrSymbol, dImbalance)
            SetAt(cMDXSymbols, quoteUpdate.bstrSymbol, quoteUpdate.bstrSymbol)

        End If

        bExists = Lookup(cQuotes, peKey, QuoteMap)
        If bExists = False Then
            QuoteMap = New QuoteData()

            'Add the QuoteMap to the cQuotes collection
            cQuotes.Add(QuoteMap, peKey)

        End If

        QuoteMap.OnQuoteUpdate(quoteUpdate)

    End Sub

    Private Sub ELLEDORPosition_OnELLEDORPositionUpdateXML(ByRef bstrPosition As String) Handles ELLEDORPosition.OnELLEDORPositionUpdateXML

        Dim AcctCollection As Collection
        Dim PosMap As PositionData
        Dim bExists As Boolean
        Dim peSymAcctKey As String
        Dim peKey As String
        Dim position As SterlingLib.structELLEDORPositionUpdate

        'New Way to De-serialize from an, XML String
        Dim xSerial As New XmlSerializer(GetType(SterlingLib.structELLEDORPositionUpdate))
        'Convert string to StringReader object
        Dim xString As New StringReader(bstrPosition)
        'Cast the string into the custom structure
        position = CType(xSerial.Deserialize(xString), SterlingLib.structELLEDORPositionUpdate)

        'Close the StringReader object
        xString.Close()

        ' Positions use two levels: "symbol_instrument" maps to a collection keyed by account,
        ' which holds the PositionData.
        peKey = position.bstrSym & "_" & position.bstrInstrument

        bExists = Lookup(cPositionMap, peKey, AcctCollection)
        If bExists = False Then
            AcctCollection = New Collection()
            PosMap = New PositionData()
            AcctCollection.Add(PosMap, position.bstrAcct)
            cPositionMap.Add(AcctCollection, peKey)

        Else
            bExists = Lookup(AcctCollection, position.bstrAcct, PosMap)
            If bExists = False Then
                PosMap = New PositionData()
                AcctCollection.Add(PosMap, position.bstrAcct)
            End If

        End If

        PosMap.OnPositionUpdate(position)

        'If this is the last position for the account, set
        'the Position Link to Snap or Update mode
        If PosMap.bLast = True Then
            ExcelHandle.bGotAllPositions = True
            ExcelHandle.OnGotLastPosition()
        End If

        'After retrieving the Data for the position, determine if we need to update
        'the spreadsheet with a new line.  If the value of cPositionSymAcct
        ' does NOT contain this key, then we did not know about the postion
        ' if can be inserted.
        peSymAcctKey = PosMap.strSymbol & "_" & PosMap.strInstrument & "_" & PosMap.strAcct

        bExists = Lookup(cPositionSymAcct, peSymAcctKey, peKey)
        ' Only the first update seen for a symbol, instrument and account pair can insert a row.
        If bExists = False Then
            cPositionSymAcct.Add(peSymAcctKey, peSymAcctKey)

            'Checks to see if we need to add the new position to the spreadsheet
            Dim bAdd As Boolean
            ' A row is added only when adding new positions is enabled and this update is not a
            ' snapshot message.
            bAdd = (bPositionLinkAddNew And Not PosMap.bMsgSnapShop)

            'Check to see if we've already added the position
            Dim bPositionLoaded As Boolean
            ' Positions already placed on the sheet are skipped, so a linked position is never
            ' inserted twice.
            bPositionLoaded = Lookup(cLoadedPositions, peSymAcctKey, peSymAcctKey)

            If (bAdd And Not bPositionLoaded) Then
                ExcelHandle.OnNewPosition(PosMap.strSymbol, PosMap.strInstrument, PosMap.strAcct)
            End If

        End If

        'Visually update the screen
        PositionServer.OnELLEDORPositionUpdate()

    End Sub

    ''' <summary>
    ''' Results come back through the ByRef arguments; the return value is never set. An empty
    ''' string throws in SymIsFuture.
    ''' </summary>
    Function GetSymAndExch(ByRef strSym As String, ByRef strExch As String, ByVal strEnteredAs As String)
        'This function is used to get the symbol and exchange by
        'the data entered when linking the symbols.  The default exchange
        'is the asterisk (*)
        Dim iLoc, iLen As Integer
        strSym = strEnteredAs
        strExch = "*"

        ' Futures keep the whole entry as the symbol with the "*" exchange.
        If (SymIsFuture(strEnteredAs) = False) Then

            iLoc = InStr(strEnteredAs, ".")
            iLen = Len(strEnteredAs)

            'Taken out the check for the current price symbol.
            'This may need to be added back at a later date.
            If (iLoc > 0 And (iLen - iLoc) = 1 And strSym.Chars(0) <> "$" And strSym.Chars(0) <> "=") Then
                'Send the Exchange from the Symbol string
                strExch = Right$(strSym, 1)
                strSym = Left(strEnteredAs, iLoc - 1)
            End If

        End If

    End Function

    Function FormatSymAndExch(ByRef strSym As String, ByRef strExch As String)
        'Function will uppercase the symbol and exchange
        Dim i As Integer
        Dim strChar As String
        Dim strUpperChar As String
        Dim bValidSym As Boolean
        Dim iLen As Integer

        iLen = strSym.Length
        bValidSym = True

        For i = 0 To iLen - 1
            strChar = strSym.Chars(i)
            strUpperChar = UCase(strSym.Chars(i))
            ' A character counts against uppercasing when uppercasing leaves it unchanged and it
            ' is not a digit, "." or "/". So "abc" becomes "ABC", while "AbC" and "$abc" are left
            ' as typed.
            If Not Char.IsDigit(strSym.Chars(i)) And strChar = strUpperChar And Not strChar = "." And Not strChar = "/" Then
                bValidSym = False
                Exit For
            End If
        Next

        If bValidSym = True Then
            strSym = UCase(strSym)
        End If

        ' The exchange is always uppercased, whatever happened to the symbol.
        strExch = UCase(strExch)

        'For Future Handling
        If strSym.Length = 7 And strSym.IndexOf("/") = 3 Then
            strExch = "X"
        End If

    End Function

    Function SymIsFuture(ByRef strSym As String) As Boolean
        'This function will return True if the following substrings
        ' are found in the 'strSym' string
        'Goal is to make the std data available throughout the application.

        Dim i As Integer
        Dim iLen As Integer
        Dim FutureStrings() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}

        iLen = Len(strSym)
        ' Entries of 12 or more characters are never treated as futures.
        If iLen >= 12 Then
            SymIsFuture = False
            Exit Function
        End If

        ' An empty string throws here, so callers must pass at least one character.
        If strSym.Chars(0) = "/" Then

            SymIsFuture = True
            Exit Function

        End If

        ' Any digit anywhere in the entry marks it as a future, so "ABC1" counts as one.
        For i = 0 To FutureStrings.GetLength(0) - 1

            If InStr(strSym, FutureStrings(i)) >= 1 Then

                'It is possible to have more than one match in the case
                '   IZ.02209.07202004.0.RQ -> No match
                '   Need to incorporate a trailing string

                SymIsFuture = True
                Exit Function

            End If

        Next

        SymIsFuture = False

    End Function

    Public Function GetRegistryKeyName(ByVal strDefault As String) As String
        Dim key As RegistryKey
        Dim keyString As String = "SOFTWARE\Sterling Technologies Inc."
        Dim strKeys() As String
        Dim i As Integer

        Try
            ' OpenSubKey returns Nothing when the key is absent; the next line then throws and the
            ' Catch returns the default.
            key = Registry.LocalMachine.OpenSubKey(keyString)
            strKeys = key.GetSubKeyNames
            For i = 0 To strKeys.GetLength(0) - 1
                ' Returns the first subkey whose name contains "Pro" or "pro"; with no match the
                ' default is returned.
                If InStr(strKeys(i), "Pro") > 0 Or InStr(strKeys(i), "pro") > 0 Then
                    key.Close()
                    Return strKeys(i)
                End If
            Next
        Catch ex As Exception
            If key IsNot Nothing Then
                key.Close()
            End If
            Return strDefault
        End Try

        key.Close()
        Return strDefault
    End Function

    ''' <summary>
    ''' A miss is detected by the exception from Item, and objItem is left unchanged. Keys here are
    ''' strings; VB Collection string keys ignore case, while a numeric key would be read as a
    ''' position.
    ''' </summary>
    Public Function Lookup(ByRef cCollection As Collection, ByRef objKey As Object, ByRef objItem As Object) As Boolean

        Try
            objItem = cCollection.Item(objKey)
            Lookup = True

        Catch
            Lookup = False

        End Try

    End Function

    ''' <summary>
    ''' Remove throws on a missing key, so the Catch does the plain add. A replaced item moves to
    ''' the end of the collection's order.
    ''' </summary>
    Public Function SetAt(ByRef cCollection As Collection, ByRef objKey As Object, ByRef objItem As Object)
        'If key exists, replace.  Otherwise simply add to the list
        Try
            cCollection.Remove(objKey)
            cCollection.Add(objItem, objKey)

        Catch
            cCollection.Add(objItem, objKey)

        End Try
    End Function

End Module
End Namespace
