Imports ExcelStandIn
Imports TaldeDex
Imports Xunit

''' <summary>
''' The add-in's issue-2 jobs, run through the Excel stand-in as it connects the add-in. Each test
''' starts the add-in as a fresh Excel would, with HOME and the terminal's data in a scratch folder
''' and no $TaldeDex.ini beside the add-in.
''' </summary>
Public Class AddInTests
    Inherits AddInSession

    Public Sub New()
        MyBase.New("", "")
    End Sub

    <Fact>
    Public Sub MenuIsBuiltAtStartupAndRemovedAtShutdown()
        Dim menu As BarNode = m_Host.MenuBar.Item("RTDLink")
        Assert.Equal(8, m_Host.MenuBar.Controls.IndexOf(menu) + 1)
        Assert.Equal({"Enable RTD", "Quote Server...", "Position Server...", "Drag 'n Drop...", "Settings...", "About"}, menu.Controls.Select(Function(n) n.Caption))
        Assert.Equal({True, False, False, False, True, True}, menu.Controls.Select(Function(n) n.Enabled))

        ' A menu left on the bar under the previous caption (as after a crash) is replaced.
        RtdGlobal.SaveINISettings()
        Assert.True(Task.Run(Sub() m_Host.Start("TaldeDex.Connect")).Wait(10000))
        Assert.Single(m_Host.MenuBar.Controls, Function(n) n.Caption = "RTDLink")

        m_Host.Shutdown()
        Assert.Null(m_Host.MenuBar.Item("RTDLink"))
    End Sub

    <Fact>
    Public Sub EnableRtdCreatesTheTerminalObjectsAndDisableClosesTheDialogs()
        Dim menu As BarNode = m_Host.MenuBar.Item("RTDLink")
        menu.Item("Enable RTD").Click()
        Assert.Equal("Disable RTD", menu.Item(1).Caption)
        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), "bstrSymbol=IBM fLastPrice=125")
        m_Sheet.Range("A1").Formula = RtdGlobal.ExcelHandle.QuoteFormula("IBM", "*", "Last Price")
        WaitFor(Function() Equals(m_Sheet.Range("A1").Value, 125.0))
        Assert.Equal({True, True, True, True, True, True}, menu.Controls.Select(Function(n) n.Enabled))
        Assert.NotNull(RtdGlobal.ELLEDORQuote)
        Assert.NotNull(RtdGlobal.ELLEDORPosition)

        menu.Item("Quote Server...").Click()
        menu.Item("About").Click()
        Assert.Equal(2, RtdGlobal.cCurrentForms.Count)

        menu.Item("Disable RTD").Click()
        Assert.Equal("Enable RTD", menu.Item(1).Caption)
        Assert.Equal({True, False, False, False, True, True}, menu.Controls.Select(Function(n) n.Enabled))
        Assert.Null(RtdGlobal.ELLEDORQuote)
        Assert.Equal(0, RtdGlobal.cCurrentForms.Count)

        ' The new terminal objects receive what the quote server registered through the old ones.
        menu.Item("Enable RTD").Click()
        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), "bstrSymbol=IBM fLastPrice=130")
        WaitFor(Function() Equals(m_Sheet.Range("A1").Value, 130.0))
    End Sub

    <Fact>
    Public Sub SettingsAreWrittenAtShutdownAndReadAtTheNextStart()
        RtdGlobal.cQuoteLinkColumns.Add("Last Price", "Last Price")
        RtdGlobal.bPositionLinkHeaders = True
        RtdGlobal.strPositionLinkUseText = "Account Only"
        m_Host.Shutdown()

        RtdGlobal.bPositionLinkHeaders = False
        RtdGlobal.strPositionLinkUseText = ""
        StartExcel()
        Assert.Equal({"Last Price"}, RtdGlobal.cQuoteLinkColumns.Cast(Of String)())
        Assert.True(RtdGlobal.bPositionLinkHeaders)
        Assert.Equal("Account Only", RtdGlobal.strPositionLinkUseText)
        Assert.Equal("RTDLink", RtdGlobal.strPrevMenuTitle)
    End Sub

End Class
