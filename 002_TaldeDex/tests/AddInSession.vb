Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports ExcelStandIn
Imports TaldeDex
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

' The add-in keeps its state in module globals, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a fresh Excel stand-in with the add-in connected: the module's state anew, no
''' $TaldeDex.ini beside the add-in, HOME and the terminal's files in a scratch folder. The
''' terminal's events and the RTD refreshes come to the test thread one at a time, as to Excel's;
''' WaitFor pumps them.
''' </summary>
Public MustInherit Class AddInSession
    Implements IDisposable

    Protected m_Host As AddInHost
    Protected m_Sheet As Excel.Worksheet
    Protected m_strScratch As String = Path.Combine(Path.GetTempPath(), "taldedex-" & Guid.NewGuid().ToString("N"))

    Protected Sub New(ByVal strQuotes As String, ByVal strPositions As String)
        Directory.CreateDirectory(m_strScratch)
        Environment.SetEnvironmentVariable("HOME", m_strScratch)
        Environment.SetEnvironmentVariable("ELLEDOR_TERMINAL_DIR", m_strScratch)
        File.WriteAllText(Path.Combine(m_strScratch, "quotes.txt"), strQuotes)
        File.WriteAllText(Path.Combine(m_strScratch, "positions.txt"), strPositions)
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "$TaldeDex.ini"))
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        StartExcel()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Host.Shutdown()
        Directory.Delete(m_strScratch, True)
    End Sub

    ''' <summary>
    ''' OnDisconnection drops the module's collections; a new Excel process would have them anew.
    ''' </summary>
    Protected Sub StartExcel()
        For Each f As FieldInfo In GetType(RtdGlobal).GetFields()
            If f.FieldType Is GetType(Collection) Then f.SetValue(Nothing, New Collection)
            If f.FieldType Is GetType(Boolean) Then f.SetValue(Nothing, False)
        Next
        RtdGlobal.QuoteServer = Nothing
        RtdGlobal.PositionServer = Nothing
        m_Host = New AddInHost(GetType(Connect).Assembly.Location)
        m_Host.Start("TaldeDex.Connect")
        m_Sheet = CType(m_Host.Application.ActiveSheet, Excel.Worksheet)
    End Sub

    Protected Sub Click(ByVal strItem As String)
        m_Host.MenuBar.Item("RTDLink").Item(strItem).Click()
    End Sub

    ''' <summary>
    ''' Lets the terminal's calls and the RTD refreshes in until the condition holds.
    ''' </summary>
    Protected Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            Assert.True(sw.ElapsedMilliseconds < 20000, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

End Class
