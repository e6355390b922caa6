<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.InteropServices.ComVisible(False)> Partial Class xfrmLineSetting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xfrmLineSetting))
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.gbAreaCode = New System.Windows.Forms.GroupBox
        Me.lblRemLongCurrent = New System.Windows.Forms.Label
        Me.lblRemLocalCurrent = New System.Windows.Forms.Label
        Me.lRemoveAreaNoLocal = New System.Windows.Forms.Label
        Me.lRemoveAreaLocal = New System.Windows.Forms.Label
        Me.cbRemoveAreaNoLocal = New System.Windows.Forms.CheckBox
        Me.cbRemoveAreaLocal = New System.Windows.Forms.CheckBox
        Me.gbCLIP = New System.Windows.Forms.GroupBox
        Me.lRemoveFirst = New System.Windows.Forms.Label
        Me.tbAddPrefix = New System.Windows.Forms.TextBox
        Me.tbRemoveFirst = New System.Windows.Forms.TextBox
        Me.cbAddPrefix = New System.Windows.Forms.CheckBox
        Me.cbRemoveFirst = New System.Windows.Forms.CheckBox
        Me.gbAreaCode.SuspendLayout()
        Me.gbCLIP.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.OK_Button.Location = New System.Drawing.Point(134, 189)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(207, 189)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'gbAreaCode
        '
        Me.gbAreaCode.Controls.Add(Me.lblRemLongCurrent)
        Me.gbAreaCode.Controls.Add(Me.lblRemLocalCurrent)
        Me.gbAreaCode.Controls.Add(Me.lRemoveAreaNoLocal)
        Me.gbAreaCode.Controls.Add(Me.lRemoveAreaLocal)
        Me.gbAreaCode.Controls.Add(Me.cbRemoveAreaNoLocal)
        Me.gbAreaCode.Controls.Add(Me.cbRemoveAreaLocal)
        Me.gbAreaCode.Location = New System.Drawing.Point(12, 12)
        Me.gbAreaCode.Name = "gbAreaCode"
        Me.gbAreaCode.Size = New System.Drawing.Size(260, 95)
        Me.gbAreaCode.TabIndex = 1
        Me.gbAreaCode.TabStop = False
        Me.gbAreaCode.Text = "Remove Area Code"
        '
        'lblRemLongCurrent
        '
        Me.lblRemLongCurrent.AutoSize = True
        Me.lblRemLongCurrent.Location = New System.Drawing.Point(215, 73)
        Me.lblRemLongCurrent.Name = "lblRemLongCurrent"
        Me.lblRemLongCurrent.Size = New System.Drawing.Size(39, 13)
        Me.lblRemLongCurrent.TabIndex = 7
        Me.lblRemLongCurrent.Text = "Label1"
        '
        'lblRemLocalCurrent
        '
        Me.lblRemLocalCurrent.AutoSize = True
        Me.lblRemLocalCurrent.Location = New System.Drawing.Point(215, 36)
        Me.lblRemLocalCurrent.Name = "lblRemLocalCurrent"
        Me.lblRemLocalCurrent.Size = New System.Drawing.Size(39, 13)
        Me.lblRemLocalCurrent.TabIndex = 6
        Me.lblRemLocalCurrent.Text = "Label1"
        '
        'lRemoveAreaNoLocal
        '
        Me.lRemoveAreaNoLocal.Location = New System.Drawing.Point(23, 73)
        Me.lRemoveAreaNoLocal.Name = "lRemoveAreaNoLocal"
        Me.lRemoveAreaNoLocal.Size = New System.Drawing.Size(172, 13)
        Me.lRemoveAreaNoLocal.TabIndex = 3
        Me.lRemoveAreaNoLocal.Text = "Current settings:                       "
        '
        'lRemoveAreaLocal
        '
        Me.lRemoveAreaLocal.Location = New System.Drawing.Point(23, 37)
        Me.lRemoveAreaLocal.Name = "lRemoveAreaLocal"
        Me.lRemoveAreaLocal.Size = New System.Drawing.Size(172, 13)
        Me.lRemoveAreaLocal.TabIndex = 2
        Me.lRemoveAreaLocal.Text = "Current settings:                       "
        '
        'cbRemoveAreaNoLocal
        '
        Me.cbRemoveAreaNoLocal.AutoSize = True
        Me.cbRemoveAreaNoLocal.Location = New System.Drawing.Point(12, 53)
        Me.cbRemoveAreaNoLocal.Name = "cbRemoveAreaNoLocal"
        Me.cbRemoveAreaNoLocal.Size = New System.Drawing.Size(137, 17)
        Me.cbRemoveAreaNoLocal.TabIndex = 1
        Me.cbRemoveAreaNoLocal.Text = "Remove Area No Local"
        Me.cbRemoveAreaNoLocal.UseVisualStyleBackColor = True
        '
        'cbRemoveAreaLocal
        '
        Me.cbRemoveAreaLocal.AutoSize = True
        Me.cbRemoveAreaLocal.Location = New System.Drawing.Point(12, 16)
        Me.cbRemoveAreaLocal.Name = "cbRemoveAreaLocal"
        Me.cbRemoveAreaLocal.Size = New System.Drawing.Size(120, 17)
        Me.cbRemoveAreaLocal.TabIndex = 0
        Me.cbRemoveAreaLocal.Text = "Remove Area Local"
        Me.cbRemoveAreaLocal.UseVisualStyleBackColor = True
        '
        'gbCLIP
        '
        Me.gbCLIP.Controls.Add(Me.lRemoveFirst)
        Me.gbCLIP.Controls.Add(Me.tbAddPrefix)
        Me.gbCLIP.Controls.Add(Me.tbRemoveFirst)
        Me.gbCLIP.Controls.Add(Me.cbAddPrefix)
        Me.gbCLIP.Controls.Add(Me.cbRemoveFirst)
        Me.gbCLIP.Location = New System.Drawing.Point(12, 116)
        Me.gbCLIP.Name = "gbCLIP"
        Me.gbCLIP.Size = New System.Drawing.Size(260, 63)
        Me.gbCLIP.TabIndex = 2
        Me.gbCLIP.TabStop = False
        Me.gbCLIP.Text = "Modify CLIP"
        '
        'lRemoveFirst
        '
        Me.lRemoveFirst.AutoSize = True
        Me.lRemoveFirst.Location = New System.Drawing.Point(121, 17)
        Me.lRemoveFirst.Name = "lRemoveFirst"
        Me.lRemoveFirst.Size = New System.Drawing.Size(104, 13)
        Me.lRemoveFirst.TabIndex = 5
        Me.lRemoveFirst.Text = "Numbers/characters"
        '
        'tbAddPrefix
        '
        Me.tbAddPrefix.Enabled = False
        Me.tbAddPrefix.Location = New System.Drawing.Point(99, 37)
        Me.tbAddPrefix.MaxLength = 1
        Me.tbAddPrefix.Name = "tbAddPrefix"
        Me.tbAddPrefix.Size = New System.Drawing.Size(16, 20)
        Me.tbAddPrefix.TabIndex = 4
        '
        'tbRemoveFirst
        '
        Me.tbRemoveFirst.Enabled = False
        Me.tbRemoveFirst.Location = New System.Drawing.Point(99, 14)
        Me.tbRemoveFirst.MaxLength = 1
        Me.tbRemoveFirst.Name = "tbRemoveFirst"
        Me.tbRemoveFirst.Size = New System.Drawing.Size(16, 20)
        Me.tbRemoveFirst.TabIndex = 3
        '
        'cbAddPrefix
        '
        Me.cbAddPrefix.AutoSize = True
        Me.cbAddPrefix.Location = New System.Drawing.Point(12, 39)
        Me.cbAddPrefix.Name = "cbAddPrefix"
        Me.cbAddPrefix.Size = New System.Drawing.Size(74, 17)
        Me.cbAddPrefix.TabIndex = 2
        Me.cbAddPrefix.Text = "Add Prefix"
        Me.cbAddPrefix.UseVisualStyleBackColor = True
        '
        'cbRemoveFirst
        '
        Me.cbRemoveFirst.AutoSize = True
        Me.cbRemoveFirst.Location = New System.Drawing.Point(12, 17)
        Me.cbRemoveFirst.Name = "cbRemoveFirst"
        Me.cbRemoveFirst.Size = New System.Drawing.Size(85, 17)
        Me.cbRemoveFirst.TabIndex = 0
        Me.cbRemoveFirst.Text = "Remove first"
        Me.cbRemoveFirst.UseVisualStyleBackColor = True
        '
        'xfrmLineSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 223)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.gbCLIP)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.gbAreaCode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "xfrmLineSetting"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Setting"
        Me.gbAreaCode.ResumeLayout(False)
        Me.gbAreaCode.PerformLayout()
        Me.gbCLIP.ResumeLayout(False)
        Me.gbCLIP.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents gbAreaCode As System.Windows.Forms.GroupBox
    Friend WithEvents gbCLIP As System.Windows.Forms.GroupBox
    Friend WithEvents cbRemoveAreaLocal As System.Windows.Forms.CheckBox
    Friend WithEvents lRemoveAreaNoLocal As System.Windows.Forms.Label
    Friend WithEvents lRemoveAreaLocal As System.Windows.Forms.Label
    Friend WithEvents cbRemoveAreaNoLocal As System.Windows.Forms.CheckBox
    Friend WithEvents lRemoveFirst As System.Windows.Forms.Label
    Friend WithEvents tbAddPrefix As System.Windows.Forms.TextBox
    Friend WithEvents tbRemoveFirst As System.Windows.Forms.TextBox
    Friend WithEvents cbAddPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents cbRemoveFirst As System.Windows.Forms.CheckBox
    Friend WithEvents lblRemLongCurrent As System.Windows.Forms.Label
    Friend WithEvents lblRemLocalCurrent As System.Windows.Forms.Label

End Class
