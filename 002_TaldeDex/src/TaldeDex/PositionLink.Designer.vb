Namespace TaldeDex
Partial Class PositionLink
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        If bCallExcelOnConnect Then
            RtdGlobal.ExcelHandle.OnPositionLinkConnect()
        End If

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents listboxPositionLinkColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents buttonSelectAll As System.Windows.Forms.Button
    Friend WithEvents buttonClearAll As System.Windows.Forms.Button
    Friend WithEvents checkPositionLinkHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents radioPositionLinkGetAll As System.Windows.Forms.RadioButton
    Friend WithEvents radioPositionLinkGetSpecific As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboboxPositionLinkUse As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents textboxPositionLinkCellRange As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents textboxPositionLinkPasteCell As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents checkPositionLinkAddNew As System.Windows.Forms.CheckBox
    Friend WithEvents buttonSettings As System.Windows.Forms.Button
    Friend WithEvents buttonConnect As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.checkPositionLinkHeaders = New System.Windows.Forms.CheckBox
        Me.buttonClearAll = New System.Windows.Forms.Button
        Me.buttonSelectAll = New System.Windows.Forms.Button
        Me.listboxPositionLinkColumns = New System.Windows.Forms.CheckedListBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.textboxPositionLinkCellRange = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.comboboxPositionLinkUse = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.radioPositionLinkGetSpecific = New System.Windows.Forms.RadioButton
        Me.radioPositionLinkGetAll = New System.Windows.Forms.RadioButton
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.textboxPositionLinkPasteCell = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.buttonSettings = New System.Windows.Forms.Button
        Me.checkPositionLinkAddNew = New System.Windows.Forms.CheckBox
        Me.buttonConnect = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.checkPositionLinkHeaders)
        Me.GroupBox1.Controls.Add(Me.buttonClearAll)
        Me.GroupBox1.Controls.Add(Me.buttonSelectAll)
        Me.GroupBox1.Controls.Add(Me.listboxPositionLinkColumns)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(152, 285)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Position Items"
        '
        'checkPositionLinkHeaders
        '
        Me.checkPositionLinkHeaders.Location = New System.Drawing.Point(8, 234)
        Me.checkPositionLinkHeaders.Name = "checkPositionLinkHeaders"
        Me.checkPositionLinkHeaders.Size = New System.Drawing.Size(136, 15)
        Me.checkPositionLinkHeaders.TabIndex = 1
        Me.checkPositionLinkHeaders.Text = "Show column headers"
        '
        'buttonClearAll
        '
        Me.buttonClearAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonClearAll.Location = New System.Drawing.Point(80, 253)
        Me.buttonClearAll.Name = "buttonClearAll"
        Me.buttonClearAll.Size = New System.Drawing.Size(64, 24)
        Me.buttonClearAll.TabIndex = 3
        Me.buttonClearAll.Text = "Clear All"
        '
        'buttonSelectAll
        '
        Me.buttonSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonSelectAll.Location = New System.Drawing.Point(7, 253)
        Me.buttonSelectAll.Name = "buttonSelectAll"
        Me.buttonSelectAll.Size = New System.Drawing.Size(64, 24)
        Me.buttonSelectAll.TabIndex = 2
        Me.buttonSelectAll.Text = "Select All"
        '
        'listboxPositionLinkColumns
        '
        Me.listboxPositionLinkColumns.CheckOnClick = True
        Me.listboxPositionLinkColumns.Location = New System.Drawing.Point(8, 16)
        Me.listboxPositionLinkColumns.Name = "listboxPositionLinkColumns"
        Me.listboxPositionLinkColumns.Size = New System.Drawing.Size(136, 214)
        Me.listboxPositionLinkColumns.TabIndex = 0
        Me.listboxPositionLinkColumns.Items.AddRange(New Object() {"Symbol", _
                                                                   "Account", _
                                                                   "Qty Bot", _
                                                                   "Qty Sld", _
                                                                   "Pos", _
                                                                   "$Unreal", _
                                                                   "$Real", _
                                                                   "Trds", _
                                                                   "$Bot", _
                                                                   "$Sld", _
                                                                   "$SldLong", _
                                                                   "$SldShort", _
                                                                   "QtySldLong", _
                                                                   "QtySldShort", _
                                                                   "$Total P/L", _
                                                                   "Opg Pos", _
                                                                   "Last Price", _
                                                                   "Close Price", _
                                                                   "Change", _
                                                                   "PosAvgPrc", _
                                                                   "OPP"})
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.textboxPositionLinkCellRange)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.comboboxPositionLinkUse)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.radioPositionLinkGetSpecific)
        Me.GroupBox2.Controls.Add(Me.radioPositionLinkGetAll)
        Me.GroupBox2.Location = New System.Drawing.Point(168, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 152)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Symbol/Account Information"
        '
        'textboxPositionLinkCellRange
        '
        Me.textboxPositionLinkCellRange.Location = New System.Drawing.Point(33, 122)
        Me.textboxPositionLinkCellRange.Name = "textboxPositionLinkCellRange"
        Me.textboxPositionLinkCellRange.Size = New System.Drawing.Size(157, 20)
        Me.textboxPositionLinkCellRange.TabIndex = 5
        Me.textboxPositionLinkCellRange.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(31, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(141, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Symbol/Account cell range:"
        '
        'comboboxPositionLinkUse
        '
        Me.comboboxPositionLinkUse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxPositionLinkUse.Location = New System.Drawing.Point(61, 73)
        Me.comboboxPositionLinkUse.MaxDropDownItems = 3
        Me.comboboxPositionLinkUse.Name = "comboboxPositionLinkUse"
        Me.comboboxPositionLinkUse.Size = New System.Drawing.Size(129, 21)
        Me.comboboxPositionLinkUse.TabIndex = 3
        Me.comboboxPositionLinkUse.Items.AddRange(New Object() {"Symbol & Account", _
                                                                "Symbol Only", _
                                                                "Account Only"})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(31, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Use:"
        '
        'radioPositionLinkGetSpecific
        '
        Me.radioPositionLinkGetSpecific.Location = New System.Drawing.Point(16, 48)
        Me.radioPositionLinkGetSpecific.Name = "radioPositionLinkGetSpecific"
        Me.radioPositionLinkGetSpecific.Size = New System.Drawing.Size(160, 16)
        Me.radioPositionLinkGetSpecific.TabIndex = 1
        Me.radioPositionLinkGetSpecific.Text = "Get specific positions"
        '
        'radioPositionLinkGetAll
        '
        Me.radioPositionLinkGetAll.Location = New System.Drawing.Point(16, 24)
        Me.radioPositionLinkGetAll.Name = "radioPositionLinkGetAll"
        Me.radioPositionLinkGetAll.Size = New System.Drawing.Size(158, 17)
        Me.radioPositionLinkGetAll.TabIndex = 0
        Me.radioPositionLinkGetAll.Text = "Get all available positions"
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(61, 73)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(120, 21)
        Me.ComboBox1.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.textboxPositionLinkPasteCell)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Location = New System.Drawing.Point(168, 226)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 67)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Insert Data"
        '
        'textboxPositionLinkPasteCell
        '
        Me.textboxPositionLinkPasteCell.Location = New System.Drawing.Point(17, 36)
        Me.textboxPositionLinkPasteCell.Name = "textboxPositionLinkPasteCell"
        Me.textboxPositionLinkPasteCell.Size = New System.Drawing.Size(157, 20)
        Me.textboxPositionLinkPasteCell.TabIndex = 1
        Me.textboxPositionLinkPasteCell.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Start at cell:"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.buttonSettings)
        Me.GroupBox4.Controls.Add(Me.checkPositionLinkAddNew)
        Me.GroupBox4.Location = New System.Drawing.Point(168, 168)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(200, 50)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "New Positions"
        '
        'buttonSettings
        '
        Me.buttonSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonSettings.Location = New System.Drawing.Point(125, 18)
        Me.buttonSettings.Name = "buttonSettings"
        Me.buttonSettings.Size = New System.Drawing.Size(65, 22)
        Me.buttonSettings.TabIndex = 1
        Me.buttonSettings.Text = "Settings..."
        '
        'checkPositionLinkAddNew
        '
        Me.checkPositionLinkAddNew.Location = New System.Drawing.Point(16, 20)
        Me.checkPositionLinkAddNew.Name = "checkPositionLinkAddNew"
        Me.checkPositionLinkAddNew.Size = New System.Drawing.Size(115, 17)
        Me.checkPositionLinkAddNew.TabIndex = 0
        Me.checkPositionLinkAddNew.Text = "Add new positions"
        '
        'buttonConnect
        '
        Me.buttonConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonConnect.Location = New System.Drawing.Point(168, 301)
        Me.buttonConnect.Name = "buttonConnect"
        Me.buttonConnect.Size = New System.Drawing.Size(96, 24)
        Me.buttonConnect.TabIndex = 4
        Me.buttonConnect.Text = "Connect"
        '
        'buttonCancel
        '
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonCancel.Location = New System.Drawing.Point(271, 301)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(96, 24)
        Me.buttonCancel.TabIndex = 5
        Me.buttonCancel.Text = "Cancel"
        '
        'PositionLink
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(373, 330)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonConnect)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "PositionLink"
        Me.ShowInTaskbar = False
        Me.Text = "RTD Position Server"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
