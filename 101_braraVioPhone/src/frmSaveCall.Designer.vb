<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmSaveCall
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSaveCall))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lSave = New System.Windows.Forms.Label()
        Me.lbSaveTable = New System.Windows.Forms.ListBox()
        Me.lAllocation = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.pRecord = New System.Windows.Forms.Panel()
        Me.lbRecords = New System.Windows.Forms.ListBox()
        Me.pAdd = New System.Windows.Forms.Panel()
        Me.btn_Find = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.lAlloc = New System.Windows.Forms.Label()
        Me.Help_Button = New System.Windows.Forms.Button()
        Me.tt_Find = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pRecord.SuspendLayout()
        Me.pAdd.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(159, 260)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 2
        Me.Cancel_Button.Text = "Cancel"
        '
        'lSave
        '
        Me.lSave.AutoSize = True
        Me.lSave.Location = New System.Drawing.Point(12, 9)
        Me.lSave.Name = "lSave"
        Me.lSave.Size = New System.Drawing.Size(174, 13)
        Me.lSave.TabIndex = 1
        Me.lSave.Text = "&Save call data in the following table"
        '
        'lbSaveTable
        '
        Me.lbSaveTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbSaveTable.FormattingEnabled = True
        Me.lbSaveTable.Location = New System.Drawing.Point(15, 25)
        Me.lbSaveTable.Name = "lbSaveTable"
        Me.lbSaveTable.Size = New System.Drawing.Size(290, 82)
        Me.lbSaveTable.TabIndex = 1
        '
        'lAllocation
        '
        Me.lAllocation.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lAllocation.AutoSize = True
        Me.lAllocation.Location = New System.Drawing.Point(12, 115)
        Me.lAllocation.Name = "lAllocation"
        Me.lAllocation.Size = New System.Drawing.Size(237, 13)
        Me.lAllocation.TabIndex = 3
        Me.lAllocation.Text = "The allocation will be made to the current record."
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Location = New System.Drawing.Point(15, 252)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(290, 2)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "_"
        '
        'pRecord
        '
        Me.pRecord.Controls.Add(Me.lbRecords)
        Me.pRecord.Controls.Add(Me.pAdd)
        Me.pRecord.Controls.Add(Me.lAlloc)
        Me.pRecord.Location = New System.Drawing.Point(15, 115)
        Me.pRecord.Name = "pRecord"
        Me.pRecord.Size = New System.Drawing.Size(290, 134)
        Me.pRecord.TabIndex = 2
        '
        'lbRecords
        '
        Me.lbRecords.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lbRecords.FormattingEnabled = True
        Me.lbRecords.Location = New System.Drawing.Point(0, 21)
        Me.lbRecords.Name = "lbRecords"
        Me.lbRecords.Size = New System.Drawing.Size(290, 82)
        Me.lbRecords.TabIndex = 5
        '
        'pAdd
        '
        Me.pAdd.Controls.Add(Me.btn_Find)
        Me.pAdd.Controls.Add(Me.btnAdd)
        Me.pAdd.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pAdd.Location = New System.Drawing.Point(0, 103)
        Me.pAdd.Name = "pAdd"
        Me.pAdd.Size = New System.Drawing.Size(290, 31)
        Me.pAdd.TabIndex = 3
        '
        'btn_Find
        '
        Me.btn_Find.Image = CType(resources.GetObject("btn_Find.Image"), System.Drawing.Image)
        Me.btn_Find.Location = New System.Drawing.Point(3, 6)
        Me.btn_Find.Name = "btn_Find"
        Me.btn_Find.Size = New System.Drawing.Size(26, 23)
        Me.btn_Find.TabIndex = 1
        Me.tt_Find.SetToolTip(Me.btn_Find, "Datensatz finden")
        Me.btn_Find.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(147, 6)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(140, 23)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Add record"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'lAlloc
        '
        Me.lAlloc.AutoSize = True
        Me.lAlloc.Location = New System.Drawing.Point(-3, 0)
        Me.lAlloc.Name = "lAlloc"
        Me.lAlloc.Size = New System.Drawing.Size(224, 13)
        Me.lAlloc.TabIndex = 2
        Me.lAlloc.Text = "and give the &allocation for the following record"
        '
        'Help_Button
        '
        Me.Help_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Help_Button.Location = New System.Drawing.Point(15, 263)
        Me.Help_Button.Name = "Help_Button"
        Me.Help_Button.Size = New System.Drawing.Size(67, 23)
        Me.Help_Button.TabIndex = 4
        Me.Help_Button.Text = "Help"
        '
        'tt_Find
        '
        Me.tt_Find.AutoPopDelay = 5000
        Me.tt_Find.InitialDelay = 100
        Me.tt_Find.ReshowDelay = 100
        '
        'frmSaveCall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(317, 301)
        Me.Controls.Add(Me.Help_Button)
        Me.Controls.Add(Me.pRecord)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.lAllocation)
        Me.Controls.Add(Me.lbSaveTable)
        Me.Controls.Add(Me.lSave)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaveCall"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmSaveCall"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pRecord.ResumeLayout(False)
        Me.pRecord.PerformLayout()
        Me.pAdd.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lSave As System.Windows.Forms.Label
    Friend WithEvents lbSaveTable As System.Windows.Forms.ListBox
    Friend WithEvents lAllocation As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents pRecord As System.Windows.Forms.Panel
    Friend WithEvents lAlloc As System.Windows.Forms.Label
    Friend WithEvents Help_Button As System.Windows.Forms.Button
    Friend WithEvents lbRecords As System.Windows.Forms.ListBox
    Friend WithEvents pAdd As System.Windows.Forms.Panel
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btn_Find As System.Windows.Forms.Button
    Friend WithEvents tt_Find As System.Windows.Forms.ToolTip

End Class
