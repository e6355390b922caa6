<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmFieldAlloc
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFieldAlloc))
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.lField = New System.Windows.Forms.Label
        Me.lExpression = New System.Windows.Forms.Label
        Me.cbFields = New System.Windows.Forms.ComboBox
        Me.tbExpression = New System.Windows.Forms.TextBox
        Me.line = New System.Windows.Forms.GroupBox
        Me.Edit_Button = New System.Windows.Forms.Button
        Me.Help_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(196, 110)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(70, 20)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(274, 110)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(70, 20)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'lField
        '
        Me.lField.AutoSize = True
        Me.lField.Location = New System.Drawing.Point(12, 15)
        Me.lField.Name = "lField"
        Me.lField.Size = New System.Drawing.Size(29, 13)
        Me.lField.TabIndex = 1
        Me.lField.Text = "&Field"
        '
        'lExpression
        '
        Me.lExpression.AutoSize = True
        Me.lExpression.Location = New System.Drawing.Point(12, 42)
        Me.lExpression.Name = "lExpression"
        Me.lExpression.Size = New System.Drawing.Size(58, 13)
        Me.lExpression.TabIndex = 2
        Me.lExpression.Text = "E&xpression"
        '
        'cbFields
        '
        Me.cbFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFields.Location = New System.Drawing.Point(79, 12)
        Me.cbFields.Name = "cbFields"
        Me.cbFields.Size = New System.Drawing.Size(263, 21)
        Me.cbFields.TabIndex = 3
        '
        'tbExpression
        '
        Me.tbExpression.Location = New System.Drawing.Point(79, 39)
        Me.tbExpression.Name = "tbExpression"
        Me.tbExpression.Size = New System.Drawing.Size(263, 20)
        Me.tbExpression.TabIndex = 4
        '
        'line
        '
        Me.line.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.line.Location = New System.Drawing.Point(8, 96)
        Me.line.Name = "line"
        Me.line.Size = New System.Drawing.Size(336, 2)
        Me.line.TabIndex = 8
        Me.line.TabStop = False
        Me.line.Text = "_"
        '
        'Edit_Button
        '
        Me.Edit_Button.Enabled = False
        Me.Edit_Button.Location = New System.Drawing.Point(272, 65)
        Me.Edit_Button.Name = "Edit_Button"
        Me.Edit_Button.Size = New System.Drawing.Size(70, 20)
        Me.Edit_Button.TabIndex = 9
        Me.Edit_Button.Text = "&Edit..."
        Me.Edit_Button.UseVisualStyleBackColor = True
        '
        'Help_Button
        '
        Me.Help_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Help_Button.DialogResult = System.Windows.Forms.DialogResult.None
        Me.Help_Button.Location = New System.Drawing.Point(8, 110)
        Me.Help_Button.Name = "Help_Button"
        Me.Help_Button.Size = New System.Drawing.Size(70, 20)
        Me.Help_Button.TabIndex = 10
        Me.Help_Button.Text = "Help"
        '
        'frmFieldAlloc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 142)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Help_Button)
        Me.Controls.Add(Me.Edit_Button)
        Me.Controls.Add(Me.line)
        Me.Controls.Add(Me.tbExpression)
        Me.Controls.Add(Me.cbFields)
        Me.Controls.Add(Me.lExpression)
        Me.Controls.Add(Me.lField)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = gcMod
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit field allocation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lField As System.Windows.Forms.Label
    Friend WithEvents lExpression As System.Windows.Forms.Label
    Friend WithEvents cbFields As System.Windows.Forms.ComboBox
    Friend WithEvents tbExpression As System.Windows.Forms.TextBox
    Friend WithEvents line As System.Windows.Forms.GroupBox
    Friend WithEvents Edit_Button As System.Windows.Forms.Button
    Friend WithEvents Help_Button As System.Windows.Forms.Button
End Class
