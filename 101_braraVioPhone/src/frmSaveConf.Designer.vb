<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.InteropServices.ComVisibleAttribute(0)> _
Partial Class frmSaveConf
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
    Dim components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSaveConf))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.lTable = New System.Windows.Forms.Label()
        Me.cbTable = New System.Windows.Forms.ComboBox()
        Me.lField = New System.Windows.Forms.Label()
        Me.lvTable = New System.Windows.Forms.ListView()
        Me.chCallData = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chField = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.line = New System.Windows.Forms.GroupBox()
        Me.cbRecord = New System.Windows.Forms.CheckBox()
        Me.lPrint = New System.Windows.Forms.Label()
        Me.tbPrint = New System.Windows.Forms.TextBox()
        Me.lMax = New System.Windows.Forms.Label()
        Me.tbMax = New System.Windows.Forms.TextBox()
        Me.lRecordD = New System.Windows.Forms.Label()
        Me.New_Button = New System.Windows.Forms.Button()
        Me.Edit_Button = New System.Windows.Forms.Button()
        Me.Delete_Button = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.pPrint = New System.Windows.Forms.Panel()
        Me.btnEditMasterTable = New System.Windows.Forms.Button()
        Me.tbMasterTable = New System.Windows.Forms.TextBox()
        Me.lblMasterTable = New System.Windows.Forms.Label()
        Me.pPrint.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.OK_Button.Location = New System.Drawing.Point(266, 347)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(352, 347)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Location = New System.Drawing.Point(10, 347)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(80, 23)
        Me.btnHelp.TabIndex = 1
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'lTable
        '
        Me.lTable.AutoSize = True
        Me.lTable.Location = New System.Drawing.Point(7, 11)
        Me.lTable.Name = "lTable"
        Me.lTable.Size = New System.Drawing.Size(156, 13)
        Me.lTable.TabIndex = 2
        Me.lTable.Text = "&Table for saving call information"
        '
        'cbTable
        '
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(10, 32)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(336, 21)
        Me.cbTable.TabIndex = 3
        '
        'lField
        '
        Me.lField.AutoSize = True
        Me.lField.Location = New System.Drawing.Point(7, 60)
        Me.lField.Name = "lField"
        Me.lField.Size = New System.Drawing.Size(77, 13)
        Me.lField.TabIndex = 4
        Me.lField.Text = "&Field allocation"
        '
        'lvTable
        '
        Me.lvTable.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCallData, Me.chField})
        Me.lvTable.FullRowSelect = True
        Me.lvTable.Location = New System.Drawing.Point(10, 81)
        Me.lvTable.MultiSelect = False
        Me.lvTable.Name = "lvTable"
        Me.lvTable.Size = New System.Drawing.Size(336, 147)
        Me.lvTable.TabIndex = 5
        Me.lvTable.UseCompatibleStateImageBehavior = False
        Me.lvTable.View = System.Windows.Forms.View.Details
        '
        'chCallData
        '
        Me.chCallData.Text = "Call data"
        Me.chCallData.Width = 134
        '
        'chField
        '
        Me.chField.Text = "Field"
        Me.chField.Width = 191
        '
        'line
        '
        Me.line.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.line.Location = New System.Drawing.Point(12, 336)
        Me.line.Name = "line"
        Me.line.Size = New System.Drawing.Size(420, 2)
        Me.line.TabIndex = 7
        Me.line.TabStop = False
        Me.line.Text = "_"
        '
        'cbRecord
        '
        Me.cbRecord.AutoSize = True
        Me.cbRecord.Location = New System.Drawing.Point(10, 242)
        Me.cbRecord.Name = "cbRecord"
        Me.cbRecord.Size = New System.Drawing.Size(251, 17)
        Me.cbRecord.TabIndex = 8
        Me.cbRecord.Text = "Display &record choice  from most important table"
        Me.cbRecord.UseVisualStyleBackColor = True
        '
        'lPrint
        '
        Me.lPrint.AutoSize = True
        Me.lPrint.Location = New System.Drawing.Point(1, 10)
        Me.lPrint.Name = "lPrint"
        Me.lPrint.Size = New System.Drawing.Size(65, 13)
        Me.lPrint.TabIndex = 9
        Me.lPrint.Text = "&Print Display"
        '
        'tbPrint
        '
        Me.tbPrint.Location = New System.Drawing.Point(143, 6)
        Me.tbPrint.Name = "tbPrint"
        Me.tbPrint.Size = New System.Drawing.Size(174, 20)
        Me.tbPrint.TabIndex = 10
        '
        'lMax
        '
        Me.lMax.AutoSize = True
        Me.lMax.Location = New System.Drawing.Point(1, 33)
        Me.lMax.Name = "lMax"
        Me.lMax.Size = New System.Drawing.Size(51, 13)
        Me.lMax.TabIndex = 11
        Me.lMax.Text = "&Maximum"
        '
        'tbMax
        '
        Me.tbMax.Location = New System.Drawing.Point(69, 30)
        Me.tbMax.Name = "tbMax"
        Me.tbMax.Size = New System.Drawing.Size(26, 20)
        Me.tbMax.TabIndex = 12
        Me.tbMax.Text = "10"
        '
        'lRecordD
        '
        Me.lRecordD.AutoSize = True
        Me.lRecordD.Location = New System.Drawing.Point(101, 33)
        Me.lRecordD.Name = "lRecordD"
        Me.lRecordD.Size = New System.Drawing.Size(84, 13)
        Me.lRecordD.TabIndex = 13
        Me.lRecordD.Text = "Display Records"
        '
        'New_Button
        '
        Me.New_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.New_Button.Location = New System.Drawing.Point(352, 146)
        Me.New_Button.Name = "New_Button"
        Me.New_Button.Size = New System.Drawing.Size(80, 23)
        Me.New_Button.TabIndex = 14
        Me.New_Button.Text = "New"
        Me.New_Button.UseVisualStyleBackColor = True
        '
        'Edit_Button
        '
        Me.Edit_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Edit_Button.Enabled = False
        Me.Edit_Button.Location = New System.Drawing.Point(352, 175)
        Me.Edit_Button.Name = "Edit_Button"
        Me.Edit_Button.Size = New System.Drawing.Size(80, 23)
        Me.Edit_Button.TabIndex = 15
        Me.Edit_Button.Text = "&Edit..."
        Me.Edit_Button.UseVisualStyleBackColor = True
        '
        'Delete_Button
        '
        Me.Delete_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Delete_Button.Enabled = False
        Me.Delete_Button.Location = New System.Drawing.Point(352, 204)
        Me.Delete_Button.Name = "Delete_Button"
        Me.Delete_Button.Size = New System.Drawing.Size(80, 23)
        Me.Delete_Button.TabIndex = 16
        Me.Delete_Button.Text = "&Delete"
        Me.Delete_Button.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Location = New System.Drawing.Point(323, 6)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(80, 23)
        Me.btnEdit.TabIndex = 17
        Me.btnEdit.Text = "&Edit..."
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'pPrint
        '
        Me.pPrint.Controls.Add(Me.btnEditMasterTable)
        Me.pPrint.Controls.Add(Me.tbMasterTable)
        Me.pPrint.Controls.Add(Me.lblMasterTable)
        Me.pPrint.Controls.Add(Me.btnEdit)
        Me.pPrint.Controls.Add(Me.lRecordD)
        Me.pPrint.Controls.Add(Me.tbMax)
        Me.pPrint.Controls.Add(Me.lMax)
        Me.pPrint.Controls.Add(Me.tbPrint)
        Me.pPrint.Controls.Add(Me.lPrint)
        Me.pPrint.Location = New System.Drawing.Point(28, 255)
        Me.pPrint.Name = "pPrint"
        Me.pPrint.Size = New System.Drawing.Size(409, 78)
        Me.pPrint.TabIndex = 18
        '
        'btnEditMasterTable
        '
        Me.btnEditMasterTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditMasterTable.Location = New System.Drawing.Point(324, 55)
        Me.btnEditMasterTable.Name = "btnEditMasterTable"
        Me.btnEditMasterTable.Size = New System.Drawing.Size(80, 23)
        Me.btnEditMasterTable.TabIndex = 20
        Me.btnEditMasterTable.Text = "&Edit..."
        Me.btnEditMasterTable.UseVisualStyleBackColor = True
        '
        'tbMasterTable
        '
        Me.tbMasterTable.Location = New System.Drawing.Point(205, 55)
        Me.tbMasterTable.Name = "tbMasterTable"
        Me.tbMasterTable.ReadOnly = True
        Me.tbMasterTable.Size = New System.Drawing.Size(112, 20)
        Me.tbMasterTable.TabIndex = 19
        '
        'lblMasterTable
        '
        Me.lblMasterTable.AutoSize = True
        Me.lblMasterTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMasterTable.Location = New System.Drawing.Point(1, 58)
        Me.lblMasterTable.Name = "lblMasterTable"
        Me.lblMasterTable.Size = New System.Drawing.Size(94, 13)
        Me.lblMasterTable.TabIndex = 18
        Me.lblMasterTable.Text = "&Add new record to"
        '
        'frmSaveConf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 379)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.cbRecord)
        Me.Controls.Add(Me.pPrint)
        Me.Controls.Add(Me.Delete_Button)
        Me.Controls.Add(Me.Edit_Button)
        Me.Controls.Add(Me.New_Button)
        Me.Controls.Add(Me.line)
        Me.Controls.Add(Me.lvTable)
        Me.Controls.Add(Me.lField)
        Me.Controls.Add(Me.cbTable)
        Me.Controls.Add(Me.lTable)
        Me.Controls.Add(Me.btnHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaveConf"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save configuration"
        Me.pPrint.ResumeLayout(False)
        Me.pPrint.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
	Friend WithEvents lTable As System.Windows.Forms.Label
	Friend WithEvents cbTable As System.Windows.Forms.ComboBox
	Friend WithEvents lField As System.Windows.Forms.Label
	Friend WithEvents lvTable As System.Windows.Forms.ListView
	Friend WithEvents line As System.Windows.Forms.GroupBox
	Friend WithEvents cbRecord As System.Windows.Forms.CheckBox
	Friend WithEvents lPrint As System.Windows.Forms.Label
	Friend WithEvents tbPrint As System.Windows.Forms.TextBox
	Friend WithEvents lMax As System.Windows.Forms.Label
    Friend WithEvents tbMax As System.Windows.Forms.TextBox
	Friend WithEvents lRecordD As System.Windows.Forms.Label
    Friend WithEvents New_Button As System.Windows.Forms.Button
    Friend WithEvents Edit_Button As System.Windows.Forms.Button
    Friend WithEvents Delete_Button As System.Windows.Forms.Button
	Friend WithEvents btnEdit As System.Windows.Forms.Button
	Friend WithEvents pPrint As System.Windows.Forms.Panel
	Friend WithEvents chCallData As System.Windows.Forms.ColumnHeader
	Friend WithEvents chField As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnEditMasterTable As System.Windows.Forms.Button
    Friend WithEvents tbMasterTable As System.Windows.Forms.TextBox
    Friend WithEvents lblMasterTable As System.Windows.Forms.Label
#End Region 
End Class
