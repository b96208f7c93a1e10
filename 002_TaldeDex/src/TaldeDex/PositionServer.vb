' Serves live position values to Excel as an RTD server, where each formula topic names a symbol,
' instrument, account and field. ConnectData turns a topic into a PositionItem held in two places,
' a nested map of symbol_instrument to account to field and a flat collection keyed by TopicID,
' and returns its current value; DisconnectData removes both entries. When a position changes,
' OnELLEDORPositionUpdate uses the callback saved by ServerStart to ask Excel to pull data, and
' RefreshData then drains the topics queued in cPositionTopicsForUpdate under mutexPositionTopics.
' ServerStart must run before any update notice, and ServerTerminate clears the map and
' deregisters positions.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports SterlingLib

Namespace TaldeDex
<ComVisible(True), ProgId("Position.Server"), Guid("E53A5899-D861-4045-AEE1-CBFBF9B24258")> _
Public Class PositionServerClass : Implements Microsoft.Office.Interop.Excel.IRtdServer

    ''' <summary>
    ''' Excel's callback, set by ServerStart and cleared by ServerTerminate; OnELLEDORPositionUpdate
    ''' needs it to be set.
    ''' </summary>
    Dim m_ExcelRTDUpdate As Excel.IRTDUpdateEvent

    Sub New()
        ' Publishes the instance through RtdGlobal so code outside this class can reach it.
        RtdGlobal.PositionServer = Me
    End Sub

    Public Function ConnectData(ByVal TopicID As Integer, ByRef Strings As System.Array, ByRef GetNewValues As Boolean) As Object Implements Microsoft.Office.Interop.Excel.IRtdServer.ConnectData

        ' The topic strings are expected in the order symbol, instrument, account, field; the
        ' account is upper-cased so keys match whatever case the formula uses.
        GetNewValues = True   ' tell Excel to connect updates to this cell
        'Parse paramters
        Dim strSym As String = Strings(0)
        Dim strInstrument As String = Strings(1)
        Dim strAccount As String = UCase(Strings(2))
        Dim strType As String = Strings(3)
        Dim pos As PositionItem, strName As String
        Dim oData As PositionData
        'Fire up application only when required
        If (IsNothing(ELLEDORPosition) = True Or IsNothing(ELLEDORQuote) = True) Then
            ELLEDORApp = New SterlingLib.ELLEDORAppClass
            ELLEDORPosition = New SterlingLib.ELLEDORPositionClass
            ELLEDORQuote = New SterlingLib.ELLEDORQuoteClass
            bRTDEnabled = True
            ELLEDORApp.SetModeXML(True)
            ExcelHandle.OnAutoEnable()
        End If

        ' For example, symbol "ABC" and instrument "E" give the map key "ABC_E".
        strName = strSym & "_" & strInstrument
        Dim cAcctPositions As Collection
        ' cPositionMap is keyed by "sym_inst"; each collection inside it is keyed by account.
        If (Lookup(cPositionMap, strName, cAcctPositions) = False) Then
            Dim oPosInfo As SterlingLib.structELLEDORPositionUpdate
            oPosInfo = ELLEDORPosition.GetPositionInfoStruct(strSym, strInstrument, strAccount)
            ' In VB an empty string also equals Nothing, so an empty account or symbol in the
            ' snapshot is filled from the topic and its full key is recorded in cLoadedPositions.
            If oPosInfo.bstrAcct = Nothing Or oPosInfo.bstrSym = Nothing Then
                oPosInfo.bstrAcct = strAccount
                oPosInfo.bstrSym = strSym
                Dim sKey As Object = strSym & "_" & strInstrument & "_" & strAccount
                SetAt(cLoadedPositions, sKey, sKey)
            End If

            cAcctPositions = New Collection
            oData = New PositionData
            oData.OnPositionUpdate(oPosInfo)
            ' Collection.Add throws on a duplicate key, so each level is filled only after the
            ' Lookup above found no entry.
            cAcctPositions.Add(oData, strAccount)
            cPositionMap.Add(cAcctPositions, strName)
            pos = New PositionItem(strSym, strInstrument, strAccount, strType, TopicID)
            oData.cPositionItems.Add(pos, strType)
            ' Keyed by the TopicID as text so DisconnectData can find the item from Excel's
            ' integer ID.
            cPositionItems.Add(pos, CStr(TopicID))
            'we have a new security subscription so request level 1 or level 2 quote as needed
            If Me.IsQuoteRequired(strType, strSym, strInstrument) Then
                ' Instrument "O" keeps its own quote stream; every other instrument registers
                ' under "*", giving the same key, such as "ABC.*", that IsQuoteRequired builds.
                Dim sInst As String = "*"
                If (strInstrument = "O") Then
                    sInst = "O"
                End If

                SetAt(cRequestedSnap, strSym & "." & sInst, True)
                ELLEDORQuote.RegisterQuote(strSym, sInst)

            End If

            ' Positions are registered for once, until ServerTerminate deregisters them.
            If bRegisteredForPositions = False Then
                ELLEDORPosition.RegisterForPositions()
                bRegisteredForPositions = True
            End If

        Else
            Dim oAcctPos As PositionData
            If (Lookup(cAcctPositions, strAccount, oAcctPos) = False) Then
                Dim oPosInfo As SterlingLib.structELLEDORPositionUpdate
                oPosInfo = ELLEDORPosition.GetPositionInfoStruct(strSym, strInstrument, strAccount)
                If oPosInfo.bstrAcct = Nothing Or oPosInfo.bstrSym = Nothing Then
                    oPosInfo.bstrAcct = strAccount
                    oPosInfo.bstrSym = strSym
                    Dim sKey As Object = strSym & "_" & strInstrument & "_" & strAccount
                    SetAt(cLoadedPositions, sKey, sKey)
                End If

                oAcctPos = New PositionData
                cAcctPositions.Add(oAcctPos, strAccount)
                oAcctPos.OnPositionUpdate(oPosInfo)
                pos = New PositionItem(strSym, strInstrument, strAccount, strType, TopicID)
                oAcctPos.cPositionItems.Add(pos, strType)
                cPositionItems.Add(pos, CStr(TopicID))
                If Me.IsQuoteRequired(strType, strSym, strInstrument) Then
                    Dim sInst As String = "*"
                    If (strInstrument = "O") Then
                        sInst = "O"
                    End If
                    SetAt(cRequestedSnap, strSym & "." & sInst, True)
                    ELLEDORQuote.RegisterQuote(strSym, sInst)

                End If

            Else
                ' When this account already has an item for the field, that item's value is
                ' returned and no new item is made.
                If (Lookup(oAcctPos.cPositionItems, strType, pos) = False) Then
                    pos = New PositionItem(strSym, strInstrument, strAccount, strType, TopicID)
                    oAcctPos.cPositionItems.Add(pos, strType)
                    cPositionItems.Add(pos, CStr(TopicID))
                    If Me.IsQuoteRequired(strType, strSym, strInstrument) Then
                        Dim sInst As String = "*"
                        If (strInstrument = "O") Then
                            sInst = "O"
                        End If
                        SetAt(cRequestedSnap, strSym & "." & sInst, True)
                        ELLEDORQuote.RegisterQuote(strSym, sInst)

                    End If
                End If
            End If
        End If
        ' The current value becomes the cell's first value; later changes arrive through
        ' RefreshData.
        Return pos.objData

    End Function

    Public Sub DisconnectData(ByVal TopicID As Integer) Implements Microsoft.Office.Interop.Excel.IRtdServer.DisconnectData
        Dim pos As PositionItem
        Dim cAcctPositions As Collection
        Dim oAcctPos As PositionData
        ' Collection.Item throws if the TopicID is unknown. Only the item is removed; the
        ' account's PositionData, its symbol's collection and any quote registration stay in place.
        pos = cPositionItems.Item(CStr(TopicID))
        Dim strSym As String = pos.strSymbol
        Dim strInst As String = pos.strInst
        Dim strAccount As String = pos.strAccount
        Dim strType As String = pos.strType
        ' Walks the same three levels ConnectData built: symbol_instrument, then account, then
        ' field.
        cAcctPositions = cPositionMap.Item(strSym & "_" & strInst)
        oAcctPos = cAcctPositions.Item(strAccount)
        oAcctPos.cPositionItems.Remove(strType)
        cPositionItems.Remove(CStr(TopicID))

    End Sub

    Public Function Heartbeat() As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.Heartbeat
        ' Returning 1 tells Excel the server is still alive.
        Return 1
    End Function

    Public Function RefreshData(ByRef TopicCount As Integer) As System.Array Implements Microsoft.Office.Interop.Excel.IRtdServer.RefreshData
        ' mutexPositionTopics guards cPositionTopicsForUpdate against being filled while it is copied and
        ' replaced here.
        mutexPositionTopics.WaitOne()


        ' Row 0 holds TopicIDs and row 1 their values; with no queued topics the upper bound is -1
        ' and the second dimension is empty. Three queued topics give a 2 by 3 array and a
        ' TopicCount of 3.
        Dim arr(1, (cPositionTopicsForUpdate.Count - 1)) As Object
        Dim i As Integer
        Dim t As PositionItem
        Dim nCount As Integer = cPositionTopicsForUpdate.Count

        ' Collection indexes start at 1, hence the shift to the zero-based array column.
        For i = 1 To nCount
            t = cPositionTopicsForUpdate.Item(i)
            arr(0, (i - 1)) = t.nTopicID
            arr(1, (i - 1)) = t.objData
        Next
        TopicCount = nCount
        cPositionTopicsForUpdate = Nothing
        ' A fresh collection is made before the mutex is released, so updates queued after this
        ' point wait for the next refresh.
        cPositionTopicsForUpdate = New Collection
        mutexPositionTopics.ReleaseMutex()
        Return arr
    End Function

    Public Function ServerStart(ByVal CallbackObject As Microsoft.Office.Interop.Excel.IRTDUpdateEvent) As Integer Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerStart
        'register server start
        m_ExcelRTDUpdate = CallbackObject
        ' A positive return tells Excel the server started.
        ServerStart = 1
    End Function

    Public Sub ServerTerminate() Implements Microsoft.Office.Interop.Excel.IRtdServer.ServerTerminate
        m_ExcelRTDUpdate = Nothing
        ' Positions are deregistered below, so a server started again, or a position link paste,
        ' registers anew and builds the map from a new snapshot.
        bRegisteredForPositions = False
        cPositionMap = New Collection
        ExcelHandle.bGotAllPositions = False
        ELLEDORPosition.DeRegisterPositions()
    End Sub

    Public Sub OnELLEDORPositionUpdate()
        ' UpdateNotify only signals Excel; the values are handed over later when Excel calls
        ' RefreshData.
        m_ExcelRTDUpdate.UpdateNotify()
    End Sub


    Public Function IsQuoteRequired(ByVal strRequested As String, ByVal strSym As String, ByVal strInstrument As String) As Boolean

        Dim bCheckCaches As Boolean
        Dim sInst As String = ".*"

        If (strInstrument = "O") Then
            sInst = ".O"
        End If
        ' Only these six price-based fields need quotes; every other field is answered from
        ' position data alone.
        bCheckCaches = (strRequested = "fUnreal" Or strRequested = "fDollarsTotalPL" Or strRequested = "fLastPrice" Or strRequested = "fClosePrice" Or strRequested = "fChange" Or strRequested = "fOPP")

        Dim bRequireSnap As Boolean, bSnapDone As Boolean
        ' A quote is needed only for a price field whose symbol.instrument key has no entry yet in
        ' cRequestedSnap. For "ABC", instrument "E" and "fLastPrice", the first call returns True
        ' and ConnectData records "ABC.*"; later calls for that key return False.
        bRequireSnap = (bCheckCaches = True And Lookup(cRequestedSnap, strSym & sInst, bSnapDone) = False)

        If (bRequireSnap = True) Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
