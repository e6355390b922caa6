<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> <System.Runtime.InteropServices.ComVisible(False)> Partial Class frmSearchConf
	    Inherits System.Windows.Forms.Form

	    'Form overrides dispose to clean up the component list.
	    <System.Diagnostics.DebuggerNonUserCode()> _
	    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
	        If disposing AndAlso components IsNot Nothing Then
	            components.Dispose()
	        End If
	        MyBase.Dispose(disposing)
	    End Sub

	    'Required by the Windows Form Designer
	    Private components As System.ComponentModel.IContainer

	    'NOTE: The following procedure is required by the Windows Form Designer
	    'It can be modified using the Windows Form Designer.  
	    'Do not modify it using the code editor.
	    <System.Diagnostics.DebuggerStepThrough()> _
	    Private Sub InitializeComponent()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchConf))
			Me.OK_Button = New System.Windows.Forms.Button
			Me.Cancel_Button = New System.Windows.Forms.Button
			Me.line = New System.Windows.Forms.GroupBox
			Me.lTable = New System.Windows.Forms.Label
			Me.lSearchKey = New System.Windows.Forms.Label
			Me.lDisplay = New System.Windows.Forms.Label
			Me.cbTables = New System.Windows.Forms.ComboBox
			Me.cbFields = New System.Windows.Forms.ComboBox
			Me.tbDisplay = New System.Windows.Forms.TextBox
			Me.btnEdit = New System.Windows.Forms.Button
			Me.lEdit = New System.Windows.Forms.Label
			Me.SuspendLayout()
			' 
			'OK_Button
			' 
			Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
			Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.OK_Button.Location = New System.Drawing.Point(198, 130)
			Me.OK_Button.Name = "OK_Button"
			Me.OK_Button.Size = New System.Drawing.Size(67, 23)
			Me.OK_Button.TabIndex = 0
			Me.OK_Button.Text = "OK"
			' 
			'Cancel_Button
			' 
			Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
			Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.Cancel_Button.Location = New System.Drawing.Point(271, 130)
			Me.Cancel_Button.Name = "Cancel_Button"
			Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
			Me.Cancel_Button.TabIndex = 1
			Me.Cancel_Button.Text = "Cancel"
			' 
			'line
			' 
			Me.line.Anchor = System.Windows.Forms.AnchorStyles.None
			Me.line.Location = New System.Drawing.Point(11, 121)
			Me.line.Name = "line"
			Me.line.Size = New System.Drawing.Size(327, 2)
			Me.line.TabIndex = 5
			Me.line.TabStop = False
			Me.line.Text = "_"
			' 
			'lTable
			' 
			Me.lTable.AutoSize = True
			Me.lTable.Location = New System.Drawing.Point(7, 16)
			Me.lTable.Name = "lTable"
			Me.lTable.Size = New System.Drawing.Size(34, 13)
			Me.lTable.TabIndex = 6
			Me.lTable.Text = "Table"
			' 
			'lSearchKey
			' 
			Me.lSearchKey.AutoSize = True
			Me.lSearchKey.Location = New System.Drawing.Point(7, 42)
			Me.lSearchKey.Name = "lSearchKey"
			Me.lSearchKey.Size = New System.Drawing.Size(62, 13)
			Me.lSearchKey.TabIndex = 7
			Me.lSearchKey.Text = "Search Key"
			' 
			'lDisplay
			' 
			Me.lDisplay.AutoSize = True
			Me.lDisplay.Location = New System.Drawing.Point(7, 68)
			Me.lDisplay.Name = "lDisplay"
			Me.lDisplay.Size = New System.Drawing.Size(41, 13)
			Me.lDisplay.TabIndex = 8
			Me.lDisplay.Text = "Display"
			' 
			'cbTables
			' 
			Me.cbTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cbTables.FormattingEnabled = True
			Me.cbTables.Location = New System.Drawing.Point(75, 12)
			Me.cbTables.Name = "cbTables"
			Me.cbTables.Size = New System.Drawing.Size(263, 21)
			Me.cbTables.TabIndex = 9
			' 
			'cbFields
			' 
			Me.cbFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cbFields.FormattingEnabled = True
			Me.cbFields.Location = New System.Drawing.Point(75, 39)
			Me.cbFields.Name = "cbFields"
			Me.cbFields.Size = New System.Drawing.Size(263, 21)
			Me.cbFields.TabIndex = 10
			' 
			'tbDisplay
			' 
			Me.tbDisplay.Location = New System.Drawing.Point(75, 66)
			Me.tbDisplay.Name = "tbDisplay"
			Me.tbDisplay.Size = New System.Drawing.Size(263, 20)
			Me.tbDisplay.TabIndex = 11
			' 
			'btnEdit
			' 
			Me.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.None
			Me.btnEdit.Location = New System.Drawing.Point(263, 92)
			Me.btnEdit.Name = "btnEdit"
			Me.btnEdit.Size = New System.Drawing.Size(75, 23)
			Me.btnEdit.TabIndex = 12
			Me.btnEdit.Text = "&Edit..."
			Me.btnEdit.UseVisualStyleBackColor = False
			' 
			'lEdit
			' 
			Me.lEdit.AutoSize = True
			Me.lEdit.Location = New System.Drawing.Point(22, 141)
			Me.lEdit.Name = "lEdit"
			Me.lEdit.Size = New System.Drawing.Size(25, 13)
			Me.lEdit.TabIndex = 13
			Me.lEdit.Text = "Edit"
			Me.lEdit.Visible = False
			' 
			'frmSearchConf
			' 
			Me.AcceptButton = Me.btnEdit
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.ClientSize = New System.Drawing.Size(347, 163)
			Me.Controls.Add(Me.Cancel_Button)
			Me.Controls.Add(Me.lEdit)
			Me.Controls.Add(Me.OK_Button)
			Me.Controls.Add(Me.btnEdit)
			Me.Controls.Add(Me.tbDisplay)
			Me.Controls.Add(Me.cbFields)
			Me.Controls.Add(Me.cbTables)
			Me.Controls.Add(Me.lDisplay)
			Me.Controls.Add(Me.lSearchKey)
			Me.Controls.Add(Me.lTable)
			Me.Controls.Add(Me.line)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.Icon = (CType(resources.GetObject("$this.Icon"),System.Drawing.Icon))
			Me.KeyPreview = True
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "frmSearchConf"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "frmSearchConf"
			Me.ResumeLayout(False)
			Me.PerformLayout

		End Sub
		Friend WithEvents  OK_Button As System.Windows.Forms.Button
		Friend WithEvents  Cancel_Button As System.Windows.Forms.Button
		Friend WithEvents  line As System.Windows.Forms.GroupBox
		Friend WithEvents  lTable As System.Windows.Forms.Label
		Friend WithEvents  lSearchKey As System.Windows.Forms.Label
		Friend WithEvents  lDisplay As System.Windows.Forms.Label
		Friend WithEvents  cbTables As System.Windows.Forms.ComboBox
		Friend WithEvents  cbFields As System.Windows.Forms.ComboBox
		Friend WithEvents  tbDisplay As System.Windows.Forms.TextBox
		Friend WithEvents  btnEdit As System.Windows.Forms.Button
		Friend WithEvents lEdit As Label
	End Class
