<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessage))
        Me.cBtnOK = New System.Windows.Forms.Button()
        Me.cBtnDetails = New System.Windows.Forms.Button()
        Me.cRtbLong = New System.Windows.Forms.RichTextBox()
        Me.cLabImage = New System.Windows.Forms.Label()
        Me.cRtbMsg = New System.Windows.Forms.RichTextBox()
        Me.cChbDontShow = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cBtnOK
        '
        Me.cBtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBtnOK.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cBtnOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(177, Byte), Integer))
        Me.cBtnOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(191, Byte), Integer), CType(CType(212, Byte), Integer))
        Me.cBtnOK.Location = New System.Drawing.Point(234, 91)
        Me.cBtnOK.Name = "cBtnOK"
        Me.cBtnOK.Size = New System.Drawing.Size(75, 23)
        Me.cBtnOK.TabIndex = 2
        Me.cBtnOK.Text = "OK"
        Me.cBtnOK.UseVisualStyleBackColor = True
        '
        'cBtnDetails
        '
        Me.cBtnDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBtnDetails.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cBtnDetails.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(177, Byte), Integer))
        Me.cBtnDetails.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(191, Byte), Integer), CType(CType(212, Byte), Integer))
        Me.cBtnDetails.Location = New System.Drawing.Point(153, 91)
        Me.cBtnDetails.Name = "cBtnDetails"
        Me.cBtnDetails.Size = New System.Drawing.Size(75, 23)
        Me.cBtnDetails.TabIndex = 3
        Me.cBtnDetails.Text = "Details"
        Me.cBtnDetails.UseVisualStyleBackColor = True
        '
        'cRtbLong
        '
        Me.cRtbLong.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cRtbLong.BackColor = System.Drawing.SystemColors.Control
        Me.cRtbLong.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cRtbLong.Location = New System.Drawing.Point(12, 86)
        Me.cRtbLong.Name = "cRtbLong"
        Me.cRtbLong.ReadOnly = True
        Me.cRtbLong.Size = New System.Drawing.Size(297, 0)
        Me.cRtbLong.TabIndex = 4
        Me.cRtbLong.Text = ""
        Me.cRtbLong.Visible = False
        '
        'cLabImage
        '
        Me.cLabImage.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cLabImage.Location = New System.Drawing.Point(9, 9)
        Me.cLabImage.Name = "cLabImage"
        Me.cLabImage.Size = New System.Drawing.Size(60, 57)
        Me.cLabImage.TabIndex = 0
        '
        'cRtbMsg
        '
        Me.cRtbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cRtbMsg.BackColor = System.Drawing.SystemColors.Control
        Me.cRtbMsg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cRtbMsg.Location = New System.Drawing.Point(75, 12)
        Me.cRtbMsg.Name = "cRtbMsg"
        Me.cRtbMsg.ReadOnly = True
        Me.cRtbMsg.Size = New System.Drawing.Size(234, 68)
        Me.cRtbMsg.TabIndex = 5
        Me.cRtbMsg.TabStop = False
        Me.cRtbMsg.Text = ""
        '
        'cChbDontShow
        '
        Me.cChbDontShow.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cChbDontShow.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(177, Byte), Integer))
        Me.cChbDontShow.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(191, Byte), Integer), CType(CType(212, Byte), Integer))
        Me.cChbDontShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cChbDontShow.Location = New System.Drawing.Point(75, 69)
        Me.cChbDontShow.Name = "cChbDontShow"
        Me.cChbDontShow.Size = New System.Drawing.Size(234, 17)
        Me.cChbDontShow.TabIndex = 6
        Me.cChbDontShow.Text = "Dont show this message in the future"
        Me.cChbDontShow.UseVisualStyleBackColor = True
        Me.cChbDontShow.Visible = False
        '
        'frmMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(321, 126)
        Me.Controls.Add(Me.cChbDontShow)
        Me.Controls.Add(Me.cRtbMsg)
        Me.Controls.Add(Me.cBtnOK)
        Me.Controls.Add(Me.cRtbLong)
        Me.Controls.Add(Me.cBtnDetails)
        Me.Controls.Add(Me.cLabImage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(327, 148)
        Me.Name = "frmMessage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cLabImage As System.Windows.Forms.Label
    Friend WithEvents cBtnOK As System.Windows.Forms.Button
    Friend WithEvents cBtnDetails As System.Windows.Forms.Button
    Friend WithEvents cRtbLong As System.Windows.Forms.RichTextBox
    Friend WithEvents cRtbMsg As System.Windows.Forms.RichTextBox
    Friend WithEvents cChbDontShow As System.Windows.Forms.CheckBox

End Class
