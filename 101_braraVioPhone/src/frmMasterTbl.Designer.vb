<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), System.Runtime.InteropServices.ComVisible(False)> Partial Class frmMasterTbl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasterTbl))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cbMasterTable = New System.Windows.Forms.ComboBox()
        Me.lvFields = New System.Windows.Forms.ListView()
        Me.lbTable = New System.Windows.Forms.Label()
        Me.lbFields = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(124, 217)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(205, 217)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cbMasterTable
        '
        Me.cbMasterTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMasterTable.FormattingEnabled = True
        Me.cbMasterTable.Location = New System.Drawing.Point(12, 24)
        Me.cbMasterTable.Name = "cbMasterTable"
        Me.cbMasterTable.Size = New System.Drawing.Size(268, 21)
        Me.cbMasterTable.TabIndex = 2
        '
        'lvFields
        '
        Me.lvFields.CheckBoxes = True
        Me.lvFields.Location = New System.Drawing.Point(12, 72)
        Me.lvFields.Name = "lvFields"
        Me.lvFields.Size = New System.Drawing.Size(268, 130)
        Me.lvFields.TabIndex = 3
        Me.lvFields.UseCompatibleStateImageBehavior = False
        Me.lvFields.View = System.Windows.Forms.View.Details
        '
        'lbTable
        '
        Me.lbTable.AutoSize = True
        Me.lbTable.Location = New System.Drawing.Point(9, 7)
        Me.lbTable.Name = "lbTable"
        Me.lbTable.Size = New System.Drawing.Size(34, 13)
        Me.lbTable.TabIndex = 4
        Me.lbTable.Text = "Table"
        '
        'lbFields
        '
        Me.lbFields.AutoSize = True
        Me.lbFields.Location = New System.Drawing.Point(9, 55)
        Me.lbFields.Name = "lbFields"
        Me.lbFields.Size = New System.Drawing.Size(57, 13)
        Me.lbFields.TabIndex = 5
        Me.lbFields.Text = "Form fields"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(13, 208)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(267, 3)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'frmMasterTbl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 252)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lbFields)
        Me.Controls.Add(Me.lbTable)
        Me.Controls.Add(Me.lvFields)
        Me.Controls.Add(Me.cbMasterTable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMasterTbl"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Table form"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cbMasterTable As System.Windows.Forms.ComboBox
    Friend WithEvents lvFields As System.Windows.Forms.ListView
    Friend WithEvents lbTable As System.Windows.Forms.Label
    Friend WithEvents lbFields As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
