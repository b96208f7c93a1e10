' Stand-in for Excel's window: the worksheet menu bar as a menu, and one worksheet as a grid.
' Typing in a cell sets its Formula (raising SheetChange); selecting cells raises
' SheetSelectionChange.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelStandIn

    Public Class HostForm
        Inherits Form

        ''' <summary>
        ''' Only 100 rows and 26 columns (A to Z) are shown and edited, far fewer than an Excel
        ''' worksheet's 1,048,576 rows and 16,384 columns.
        ''' </summary>
        Private Const GridRows As Integer = 100
        Private Const GridColumns As Integer = 26

        Private m_Host As AddInHost
        Private m_strProgId As String
        Private m_Sheet As Excel.Worksheet
        Private m_Menu As New MenuStrip
        Private m_Grid As New DataGridView
        Private m_bShowing As Boolean

        Public Sub New(ByVal host As AddInHost, ByVal strProgId As String)
            m_Host = host
            m_strProgId = strProgId
            m_Sheet = CType(host.Application.ActiveSheet, Excel.Worksheet)
            Text = "Excel stand-in - Book1"
            Size = New Size(900, 600)

            m_Grid.Dock = DockStyle.Fill
            m_Grid.AllowUserToAddRows = False
            m_Grid.AllowUserToDeleteRows = False
            m_Grid.ColumnCount = GridColumns
            For c As Integer = 1 To GridColumns
                m_Grid.Columns(c - 1).HeaderText = Excel.Range.ColumnName(c)
                m_Grid.Columns(c - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            m_Grid.RowCount = GridRows
            For r As Integer = 1 To GridRows
                m_Grid.Rows(r - 1).HeaderCell.Value = CStr(r)
            Next
            m_Grid.RowHeadersWidth = 60
            Controls.Add(m_Grid)
            Controls.Add(m_Menu)
            MainMenuStrip = m_Menu

            AddHandler m_Host.CommandBars.Changed, AddressOf OnMenuChanged
            AddHandler m_Sheet.Changed, AddressOf OnSheetChanged
            AddHandler m_Grid.CellEndEdit, AddressOf OnCellEndEdit
            AddHandler m_Grid.SelectionChanged, AddressOf OnGridSelectionChanged
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            m_Host.Start(m_strProgId)
            BuildMenu()
            ShowCells()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            RemoveHandler m_Host.CommandBars.Changed, AddressOf OnMenuChanged
            m_Host.Shutdown()
            MyBase.OnFormClosing(e)
        End Sub

        Private Sub OnMenuChanged()
            ' Rebuilt after the current click has finished, not inside it.
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf BuildMenu))
        End Sub

        Private Sub BuildMenu()
            m_Menu.Items.Clear()
            For Each n As BarNode In m_Host.MenuBar.Controls
                m_Menu.Items.Add(MakeItem(n))
            Next
            ' Closing from the menu disconnects the add-in as closing Excel does.
            Dim file As ToolStripMenuItem = CType(m_Menu.Items(0), ToolStripMenuItem)
            file.DropDownItems.Add("E&xit", Nothing, Sub() BeginInvoke(New MethodInvoker(AddressOf Close)))
        End Sub

        Private Function MakeItem(ByVal n As BarNode) As ToolStripMenuItem
            Dim item As New ToolStripMenuItem(n.Caption)
            item.Enabled = n.Enabled
            If n.ControlType = BarNode.msoControlPopup Then
                For Each child As BarNode In n.Controls
                    If child.BeginGroup And item.DropDownItems.Count > 0 Then item.DropDownItems.Add(New ToolStripSeparator)
                    item.DropDownItems.Add(MakeItem(child))
                Next
            Else
                AddHandler item.Click, Sub() RunClick(n)
            End If
            Return item
        End Function

        Private Sub RunClick(ByVal n As BarNode)
            Try
                n.Click()
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), Text)
            End Try
        End Sub

        Private Sub OnCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            Dim v As Object = m_Grid(e.ColumnIndex, e.RowIndex).Value
            m_Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1).Formula = If(v Is Nothing, "", CStr(v))
        End Sub

        Private Sub OnGridSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_bShowing Or m_Grid.SelectedCells.Count = 0 Then Return
            Dim r1 As Integer = GridRows, c1 As Integer = GridColumns, r2 As Integer = 0, c2 As Integer = 0
            For Each cell As DataGridViewCell In m_Grid.SelectedCells
                r1 = Math.Min(r1, cell.RowIndex + 1) : r2 = Math.Max(r2, cell.RowIndex + 1)
                c1 = Math.Min(c1, cell.ColumnIndex + 1) : c2 = Math.Max(c2, cell.ColumnIndex + 1)
            Next
            m_Sheet.Range(Excel.Range.ColumnName(c1) & r1 & ":" & Excel.Range.ColumnName(c2) & r2).Select()
        End Sub

        Private Sub OnSheetChanged(ByVal Target As Excel.Range)
            ShowCells()
        End Sub

        Private Sub ShowCells()
            m_bShowing = True
            For r As Integer = 1 To GridRows
                For c As Integer = 1 To GridColumns
                    Dim rng As Excel.Range = m_Sheet.Cells(r, c)
                    Dim strFormula As String = CStr(rng.Formula)
                    ' A formula the host has no value for yet shows as it was typed.
                    Dim strShown As String = If(strFormula.StartsWith("=") And rng.Value Is Nothing, strFormula, rng.Text)
                    Dim cell As DataGridViewCell = m_Grid(c - 1, r - 1)
                    If Not cell.IsInEditMode AndAlso CStr(cell.Value) <> strShown Then cell.Value = strShown
                    ' Only an explicit right alignment shows on the right. Every other cell shows
                    ' left-aligned, unlike Excel, where General alignment puts numbers on the
                    ' right.
                    cell.Style.Alignment = If(Equals(rng.HorizontalAlignment, Excel.XlHAlign.xlHAlignRight), DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.MiddleLeft)
                Next
            Next
            m_bShowing = False
        End Sub

    End Class

End Namespace
