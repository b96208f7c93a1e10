' Hooks an add-in into Excel through the IDTExtensibility2 connection events and gives it its own
' popup menu on the worksheet menu bar. OnConnection must run first: it creates ExcelHandle and
' works out the menu caption. OnStartupComplete then uses both to clear old copies of the menu and
' add the buttons, and OnBeginShutdown deletes the menu by that same caption. The Enable button
' flips the shared bRTDEnabled flag, creates or releases the SterlingLib objects and unlocks the
' server buttons. Each other button opens one form, tracked by key in the shared cCurrentForms
' collection.
Imports office = Microsoft.Office.Core

Namespace TaldeDex
<System.Runtime.InteropServices.ProgIdAttribute("TaldeDex.Connect"), System.Runtime.InteropServices.GuidAttribute("E72D265D-1AC0-46EC-AED3-65CE5AA95BAE")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Holds the host application and add-in instance passed to OnConnection; both are cleared
    ''' again in OnDisconnection.
    ''' </summary>
    Dim applicationObject As Object
    Dim addInInstance As Object

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive Click once OnStartupComplete
    ''' assigns a button to each field.
    ''' </summary>
    Private WithEvents MenuItemQuote As Microsoft.Office.Core.CommandBarButton
    Private WithEvents MenuItemPosition As Microsoft.Office.Core.CommandBarButton
    Private WithEvents MenuItemDragDrop As Microsoft.Office.Core.CommandBarButton
    Private WithEvents MenuItemAbout As Microsoft.Office.Core.CommandBarButton
    Private WithEvents MenuItemEnable As Microsoft.Office.Core.CommandBarButton
    Private WithEvents MenuItemSettings As Microsoft.Office.Core.CommandBarButton

    Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' Settings are saved while the add-in is still connected, before its menu is removed.
        SaveINISettings()
        ' Finds the menu by the caption computed in OnConnection, so that value must not change
        ' between startup and shutdown.
        ExcelHandle.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls(strCurMenuTitle).Delete()
    End Sub

    Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        'this OnStartupComplete is fired after Excel Application loaded, so we cannot
        'raise exceptions here
        On Error Resume Next
        LoadINISettings()
        Dim objRTDMenu As Microsoft.Office.Core.CommandBarControl
        ' Removes every menu still showing under the previous caption before the new one is added,
        ' so duplicates do not pile up. The lookup fails once none is left, and the skipped
        ' assignment leaves objRTDMenu Nothing, which ends the loop.
        objRTDMenu = ExcelHandle.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls(strPrevMenuTitle)
        Do Until IsNothing(objRTDMenu)
            objRTDMenu.Delete()
            objRTDMenu = Nothing
            objRTDMenu = ExcelHandle.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls(strPrevMenuTitle)
        Loop

        ' A second sweep by tag across all command bars catches menus whose caption matches
        ' neither title; FindControl returns Nothing once no popup carries the tag, which ends the
        ' loop.
        objRTDMenu = ExcelHandle.ExcelApp.CommandBars.FindControl(office.MsoControlType.msoControlPopup, , "TaldeDexMainMenu")
        Do Until IsNothing(objRTDMenu)
            objRTDMenu.Delete()
            objRTDMenu = ExcelHandle.ExcelApp.CommandBars.FindControl(office.MsoControlType.msoControlPopup, , "TaldeDexMainMenu")
        Loop
        Dim objMainMenu As Microsoft.Office.Core.CommandBarPopup
        Dim objNewMenu As Microsoft.Office.Core.CommandBarControl
        ' Before:=8 inserts the popup at position 8 of the worksheet menu bar rather than
        ' appending it at the end.
        objMainMenu = ExcelHandle.ExcelApp.CommandBars.Item("Worksheet Menu Bar").Controls.Add(Type:=office.MsoControlType.msoControlPopup, Before:=8)
        objMainMenu.Caption = strCurMenuTitle
        ' The cleanup loops in this method find old menus by this tag, so it must stay
        ' "TaldeDexMainMenu".
        objMainMenu.Tag = "TaldeDexMainMenu"

        ' Buttons appear in the order they are added, so Enable sits at the top, and BeginGroup on
        ' later buttons draws a separator above them.
        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemEnable = objNewMenu
        MenuItemEnable.Caption = "Enable RTD"
        MenuItemEnable.Tag = "TaldeDex Enable"

        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemQuote = objNewMenu
        MenuItemQuote.Caption = "Quote Server..."
        MenuItemQuote.Tag = "TaldeDex Quote Server"
        MenuItemQuote.Enabled = False 'leave them disabled until SetMode of APP to XML
        MenuItemQuote.BeginGroup = True

        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemPosition = objNewMenu
        MenuItemPosition.Caption = "Position Server..."
        MenuItemPosition.Tag = "TaldeDex Position Server"
        MenuItemPosition.Enabled = False 'leave them disabled until SetMode of APP to XML


        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemDragDrop = objNewMenu
        MenuItemDragDrop.Caption = "Drag 'n Drop..."
        MenuItemDragDrop.Tag = "TaldeDex DragDrop"
        ' Stays disabled, like the two server buttons, until the Enable handler turns all three
        ' on.
        MenuItemDragDrop.Enabled = False

        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemSettings = objNewMenu
        MenuItemSettings.Caption = "Settings..."
        MenuItemSettings.Tag = "TaldeDex Settings"
        MenuItemSettings.BeginGroup = True


        objNewMenu = objMainMenu.Controls.Add(Type:=office.MsoControlType.msoControlButton)
        MenuItemAbout = objNewMenu
        MenuItemAbout.Caption = "About"
        MenuItemAbout.Tag = "TaldeDex About"
        MenuItemAbout.BeginGroup = True
    End Sub

    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        ' Drops the references to the SterlingLib objects, the Excel handle and the shared
        ' collections, releasing them after the add-in unloads.
        ELLEDORQuote = Nothing
        ELLEDORPosition = Nothing
        ELLEDORApp = Nothing
        ExcelHandle = Nothing
        cCurrentForms = Nothing
        cQuoteLinkColumns = Nothing
        cPositionLinkColumns = Nothing
        cDragDropQuoteColumns = Nothing
        cDragDropPositionColumns = Nothing
        cQuotes = Nothing
        cQuoteItems = Nothing
        cPositionMap = Nothing
        cPositionItems = Nothing
        cQuoteTopicsForUpdate = Nothing
        cPositionTopicsForUpdate = Nothing
        cIndHighMap = Nothing
        cIndLowMap = Nothing
        cImbalanceMap = Nothing
        cRequestedSnap = Nothing
        cLoadedPositions = Nothing
        addInInstance = Nothing
        applicationObject = Nothing
    End Sub

    Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection

        applicationObject = application
        addInInstance = addInInst

        ' Must be created here because OnStartupComplete and OnBeginShutdown both go through
        ' ExcelHandle.ExcelApp.
        ExcelHandle = New ExcelHandleClass(application)

        Dim strTitle As String
        strTitle = "RTD Link"
        ' Builds the caption from the result of GetRegistryKeyName. If it returns "RTD Link"
        ' unchanged, spaces are stripped to give "RTDLink". If it returns "Desk 2", "RTD" is
        ' appended and spaces removed, giving "Desk2RTD".
        strCurMenuTitle = GetRegistryKeyName(strTitle)
        If strCurMenuTitle <> strTitle Then strCurMenuTitle = strCurMenuTitle & "RTD"
        strCurMenuTitle = Replace(strCurMenuTitle, " ", "")
    End Sub

    Private Sub MenuItemQuote_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemQuote.Click

        ' If Lookup finds a form stored under this key, that form is brought to the front.
        ' Otherwise a new one is made and stored under the key, so repeated clicks reuse the open
        ' window.
        If Lookup(cCurrentForms, "formQuoteLink", formQuoteLink) Then
            formQuoteLink.Activate()
        Else
            formQuoteLink = New QuoteLink
            cCurrentForms.Add(formQuoteLink, "formQuoteLink")
            formQuoteLink.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            formQuoteLink.Show()
        End If
    End Sub

    Private Sub MenuItemPosition_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemPosition.Click

        ' Same single-window pattern as the quote form, keyed by "formPositionLink"; the key must
        ' match the one passed to Add.
        If Lookup(cCurrentForms, "formPositionLink", formPositionLink) Then
            formPositionLink.Activate()
        Else
            formPositionLink = New PositionLink
            cCurrentForms.Add(formPositionLink, "formPositionLink")
            formPositionLink.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            formPositionLink.Show()
        End If
    End Sub


    Private Sub MenuItemDragDrop_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemDragDrop.Click

        ' Same pattern again; the drag and drop settings form is reachable only after Enable has
        ' turned this button on.
        If Lookup(cCurrentForms, "formDragDropSettings", formDragDropSettings) Then
            formDragDropSettings.Activate()
        Else
            formDragDropSettings = New DragDropSettings
            cCurrentForms.Add(formDragDropSettings, "formDragDropSettings")
            formDragDropSettings.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            formDragDropSettings.Show()
        End If
    End Sub

    Private Sub MenuItemAbout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemAbout.Click

        ' The About form follows the same pattern but is available whether or not RTD is enabled.
        If Lookup(cCurrentForms, "formAbout", formAbout) Then
            formAbout.Activate()
        Else
            formAbout = New About
            cCurrentForms.Add(formAbout, "formAbout")
            formAbout.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            formAbout.Show()
        End If
    End Sub

    Private Sub MenuItemSettings_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemSettings.Click

        ' Settings is also usable without enabling RTD, and shares cCurrentForms with the other
        ' windows.
        If Lookup(cCurrentForms, "formSettings", formSettings) Then
            formSettings.Activate()
        Else
            formSettings = New Settings
            cCurrentForms.Add(formSettings, "formSettings")
            formSettings.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            formSettings.Show()
        End If
    End Sub

    Private Sub MenuItemEnable_Click(ByVal Ctrl As _
    Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MenuItemEnable.Click
        ' Each click toggles between the two states, keeping the menu, the flag and the
        ' SterlingLib objects in step.
        If Not bRTDEnabled Then
            MenuItemQuote.Enabled = True
            MenuItemPosition.Enabled = True
            MenuItemDragDrop.Enabled = True
            MenuItemEnable.Caption = "Disable RTD"
            ' The Sterling objects are created before SetModeXML is called on ELLEDORApp. The flag is
            ' set before that call, so the state has already switched if the call fails.
            ELLEDORApp = New SterlingLib.ELLEDORAppClass
            ELLEDORPosition = New SterlingLib.ELLEDORPositionClass
            ELLEDORQuote = New SterlingLib.ELLEDORQuoteClass
            bRTDEnabled = True
            ELLEDORApp.SetModeXML(True)
        ElseIf bRTDEnabled Then
            MenuItemQuote.Enabled = False
            MenuItemPosition.Enabled = False
            MenuItemDragDrop.Enabled = False
            MenuItemEnable.Caption = "Enable RTD"
            ' Releasing the SterlingLib objects before closing the forms means open forms lose
            ' their server objects first.
            ELLEDORApp = Nothing
            ELLEDORPosition = Nothing
            ELLEDORQuote = Nothing
            bRTDEnabled = False
            ' The loop ends only if closing a form removes it from cCurrentForms; Item(1) is the
            ' first entry because the collection is 1-based.
            Do While cCurrentForms.Count > 0
                cCurrentForms.Item(1).Close()
            Loop
        End If

    End Sub
End Class
End Namespace
