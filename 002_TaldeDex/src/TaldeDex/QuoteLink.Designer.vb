Namespace TaldeDex
Partial Class QuoteLink

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        If bCallExcelOnConnect Then
            ExcelHandle.OnQuoteLinkConnect()
        End If

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents buttonSelectAll As System.Windows.Forms.Button
    Friend WithEvents buttonClearAll As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents textboxQuoteLinkCellRange As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents textboxQuoteLinkPasteCell As System.Windows.Forms.TextBox
    Friend WithEvents buttonConnect As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents listboxQuoteLinkColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents checkQuoteLinkHeaders As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.checkQuoteLinkHeaders = New System.Windows.Forms.CheckBox
        Me.buttonClearAll = New System.Windows.Forms.Button
        Me.buttonSelectAll = New System.Windows.Forms.Button
        Me.listboxQuoteLinkColumns = New System.Windows.Forms.CheckedListBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.textboxQuoteLinkCellRange = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.textboxQuoteLinkPasteCell = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.buttonConnect = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.checkQuoteLinkHeaders)
        Me.GroupBox1.Controls.Add(Me.buttonClearAll)
        Me.GroupBox1.Controls.Add(Me.buttonSelectAll)
        Me.GroupBox1.Controls.Add(Me.listboxQuoteLinkColumns)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(152, 240)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Quote Items"
        '
        'checkQuoteLinkHeaders
        '
        Me.checkQuoteLinkHeaders.Location = New System.Drawing.Point(8, 189)
        Me.checkQuoteLinkHeaders.Name = "checkQuoteLinkHeaders"
        Me.checkQuoteLinkHeaders.Size = New System.Drawing.Size(136, 16)
        Me.checkQuoteLinkHeaders.TabIndex = 1
        Me.checkQuoteLinkHeaders.Text = "Show column headers"
        '
        'buttonClearAll
        '
        Me.buttonClearAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonClearAll.Location = New System.Drawing.Point(80, 209)
        Me.buttonClearAll.Name = "buttonClearAll"
        Me.buttonClearAll.Size = New System.Drawing.Size(64, 24)
        Me.buttonClearAll.TabIndex = 3
        Me.buttonClearAll.Text = "Clear All"
        '
        'buttonSelectAll
        '
        Me.buttonSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonSelectAll.Location = New System.Drawing.Point(8, 209)
        Me.buttonSelectAll.Name = "buttonSelectAll"
        Me.buttonSelectAll.Size = New System.Drawing.Size(64, 24)
        Me.buttonSelectAll.TabIndex = 2
        Me.buttonSelectAll.Text = "Select All"
        '
        'listboxQuoteLinkColumns
        '
        Me.listboxQuoteLinkColumns.CheckOnClick = True
        Me.listboxQuoteLinkColumns.Location = New System.Drawing.Point(8, 16)
        Me.listboxQuoteLinkColumns.Name = "listboxQuoteLinkColumns"
        Me.listboxQuoteLinkColumns.Size = New System.Drawing.Size(136, 169)
        Me.listboxQuoteLinkColumns.TabIndex = 0
        Me.listboxQuoteLinkColumns.Items.AddRange(New Object() {"Symbol", "Last Price", "Bid Price", "Ask Price", "Change", "%Change", "Last Size", "Bid Size", "Ask Size", "High", "Low", "Open", "Close", "Volume", "Last Time", "Avg Vol", "Ind High", "Ind Low", "Imbalance", "52Wk High", "52Wk Low", "EPS", "PE", "ShrsOut", "Mkt Cap", "Beta", "ExDivDate", "DivFreq", "SpCode", "Cusip", "DivAmt", "VWAP"})
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.textboxQuoteLinkCellRange)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(168, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(160, 66)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Symbol Information"
        '
        'textboxQuoteLinkCellRange
        '
        Me.textboxQuoteLinkCellRange.Location = New System.Drawing.Point(17, 36)
        Me.textboxQuoteLinkCellRange.Name = "textboxQuoteLinkCellRange"
        Me.textboxQuoteLinkCellRange.Size = New System.Drawing.Size(127, 20)
        Me.textboxQuoteLinkCellRange.TabIndex = 1
        Me.textboxQuoteLinkCellRange.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Cell range:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.textboxQuoteLinkPasteCell)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Location = New System.Drawing.Point(168, 78)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(160, 66)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Insert Data"
        '
        'textboxQuoteLinkPasteCell
        '
        Me.textboxQuoteLinkPasteCell.Location = New System.Drawing.Point(17, 36)
        Me.textboxQuoteLinkPasteCell.Name = "textboxQuoteLinkPasteCell"
        Me.textboxQuoteLinkPasteCell.Size = New System.Drawing.Size(127, 20)
        Me.textboxQuoteLinkPasteCell.TabIndex = 1
        Me.textboxQuoteLinkPasteCell.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Start at cell:"
        '
        'buttonConnect
        '
        Me.buttonConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonConnect.Location = New System.Drawing.Point(200, 192)
        Me.buttonConnect.Name = "buttonConnect"
        Me.buttonConnect.Size = New System.Drawing.Size(128, 24)
        Me.buttonConnect.TabIndex = 3
        Me.buttonConnect.Text = "Connect"
        '
        'buttonCancel
        '
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonCancel.Location = New System.Drawing.Point(200, 224)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(128, 24)
        Me.buttonCancel.TabIndex = 4
        Me.buttonCancel.Text = "Cancel"
        '
        'QuoteLink
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(334, 254)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonConnect)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "QuoteLink"
        Me.ShowInTaskbar = False
        Me.Text = "RTD Quote Server"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
