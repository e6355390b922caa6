<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlRec
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.lblFieldName = New System.Windows.Forms.Label
        Me.cbxFieldValue = New System.Windows.Forms.CheckBox
        Me.tbFieldValue = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblFieldName
        '
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(4, 4)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(39, 13)
        Me.lblFieldName.TabIndex = 0
        Me.lblFieldName.Text = "Label1"
        '
        'cbxFieldValue
        '
        Me.cbxFieldValue.AutoSize = True
        Me.cbxFieldValue.Location = New System.Drawing.Point(7, 25)
        Me.cbxFieldValue.Name = "cbxFieldValue"
        Me.cbxFieldValue.Size = New System.Drawing.Size(81, 17)
        Me.cbxFieldValue.TabIndex = 1
        Me.cbxFieldValue.Text = "CheckBox1"
        Me.cbxFieldValue.UseVisualStyleBackColor = True
        '
        'tbFieldValue
        '
        Me.tbFieldValue.Location = New System.Drawing.Point(7, 21)
        Me.tbFieldValue.Name = "tbFieldValue"
        Me.tbFieldValue.Size = New System.Drawing.Size(366, 20)
        Me.tbFieldValue.TabIndex = 2
        '
        'ctlRec
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbFieldValue)
        Me.Controls.Add(Me.cbxFieldValue)
        Me.Controls.Add(Me.lblFieldName)
        Me.Name = "ctlRec"
        Me.Size = New System.Drawing.Size(390, 50)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents cbxFieldValue As System.Windows.Forms.CheckBox
    Friend WithEvents tbFieldValue As System.Windows.Forms.TextBox

End Class
