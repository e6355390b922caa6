<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmNote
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNote))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.pNotice = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbSubject = New System.Windows.Forms.TextBox()
        Me.lSubject = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbxSaveRecord = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btn_Find = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lvProtocol = New System.Windows.Forms.ListView()
        Me.ilCallIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbxSubject = New System.Windows.Forms.TextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.tbxNote = New System.Windows.Forms.TextBox()
        Me.lSelectAsk = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(200, 100)
        Me.Panel2.TabIndex = 0
        '
        'pNotice
        '
        Me.pNotice.Location = New System.Drawing.Point(0, 0)
        Me.pNotice.Name = "pNotice"
        Me.pNotice.Size = New System.Drawing.Size(200, 100)
        Me.pNotice.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tbSubject, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'tbSubject
        '
        Me.tbSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSubject.CausesValidation = False
        Me.tbSubject.Location = New System.Drawing.Point(3, 3)
        Me.tbSubject.MaxLength = 255
        Me.tbSubject.MinimumSize = New System.Drawing.Size(4, 24)
        Me.tbSubject.Name = "tbSubject"
        Me.tbSubject.Size = New System.Drawing.Size(194, 24)
        Me.tbSubject.TabIndex = 4
        '
        'lSubject
        '
        Me.lSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lSubject.Location = New System.Drawing.Point(5, 5)
        Me.lSubject.Margin = New System.Windows.Forms.Padding(3)
        Me.lSubject.MaximumSize = New System.Drawing.Size(71, 24)
        Me.lSubject.MinimumSize = New System.Drawing.Size(71, 24)
        Me.lSubject.Name = "lSubject"
        Me.lSubject.Size = New System.Drawing.Size(71, 24)
        Me.lSubject.TabIndex = 2
        Me.lSubject.Text = "&Subject:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbxSaveRecord)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.btn_Find)
        Me.Panel1.Controls.Add(Me.Cancel_Button)
        Me.Panel1.Controls.Add(Me.OK_Button)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 255)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(344, 90)
        Me.Panel1.TabIndex = 0
        '
        'cbxSaveRecord
        '
        Me.cbxSaveRecord.AutoSize = True
        Me.cbxSaveRecord.Location = New System.Drawing.Point(12, 58)
        Me.cbxSaveRecord.Name = "cbxSaveRecord"
        Me.cbxSaveRecord.Size = New System.Drawing.Size(133, 17)
        Me.cbxSaveRecord.TabIndex = 0
        Me.cbxSaveRecord.Text = "Automatisch speichern"
        Me.cbxSaveRecord.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(10, 42)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(328, 2)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "_"
        '
        'btn_Find
        '
        Me.btn_Find.Image = CType(resources.GetObject("btn_Find.Image"), System.Drawing.Image)
        Me.btn_Find.Location = New System.Drawing.Point(12, 11)
        Me.btn_Find.Name = "btn_Find"
        Me.btn_Find.Size = New System.Drawing.Size(26, 23)
        Me.btn_Find.TabIndex = 8
        Me.btn_Find.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(262, 54)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "&Abbrechen"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(173, 54)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(200, 100)
        Me.Panel3.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(200, 100)
        Me.Panel4.TabIndex = 0
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TextBox1, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.CausesValidation = False
        Me.TextBox1.Location = New System.Drawing.Point(3, 3)
        Me.TextBox1.MaxLength = 255
        Me.TextBox1.MinimumSize = New System.Drawing.Size(4, 24)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(194, 24)
        Me.TextBox1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(5, 5)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.MaximumSize = New System.Drawing.Size(71, 24)
        Me.Label1.MinimumSize = New System.Drawing.Size(71, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "&Subject:"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.lvProtocol)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(344, 77)
        Me.Panel5.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.Panel5, "wwwwwww")
        '
        'lvProtocol
        '
        Me.lvProtocol.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lvProtocol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvProtocol.FullRowSelect = True
        Me.lvProtocol.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvProtocol.Location = New System.Drawing.Point(0, 0)
        Me.lvProtocol.MultiSelect = False
        Me.lvProtocol.Name = "lvProtocol"
        Me.lvProtocol.Size = New System.Drawing.Size(344, 77)
        Me.lvProtocol.SmallImageList = Me.ilCallIcon
        Me.lvProtocol.TabIndex = 2
        Me.lvProtocol.UseCompatibleStateImageBehavior = False
        Me.lvProtocol.View = System.Windows.Forms.View.Details
        '
        'ilCallIcon
        '
        Me.ilCallIcon.ImageStream = CType(resources.GetObject("ilCallIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilCallIcon.TransparentColor = System.Drawing.Color.White
        Me.ilCallIcon.Images.SetKeyName(0, "0")
        Me.ilCallIcon.Images.SetKeyName(1, "1")
        Me.ilCallIcon.Images.SetKeyName(2, "2")
        Me.ilCallIcon.Images.SetKeyName(3, "3")
        Me.ilCallIcon.Images.SetKeyName(4, "4")
        Me.ilCallIcon.Images.SetKeyName(5, "5")
        Me.ilCallIcon.Images.SetKeyName(6, "6")
        Me.ilCallIcon.Images.SetKeyName(7, "7")
        Me.ilCallIcon.Images.SetKeyName(8, "8")
        Me.ilCallIcon.Images.SetKeyName(9, "9")
        Me.ilCallIcon.Images.SetKeyName(10, "10")
        Me.ilCallIcon.Images.SetKeyName(11, "11")
        Me.ilCallIcon.Images.SetKeyName(12, "12")
        Me.ilCallIcon.Images.SetKeyName(13, "13")
        Me.ilCallIcon.Images.SetKeyName(14, "14")
        Me.ilCallIcon.Images.SetKeyName(15, "15")
        Me.ilCallIcon.Images.SetKeyName(16, "16")
        Me.ilCallIcon.Images.SetKeyName(17, "17")
        Me.ilCallIcon.Images.SetKeyName(18, "18")
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.Panel7)
        Me.Panel6.Controls.Add(Me.lSelectAsk)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 77)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(344, 178)
        Me.Panel6.TabIndex = 3
        Me.Panel6.TabStop = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.TableLayoutPanel3)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(340, 174)
        Me.Panel7.TabIndex = 1
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.tbxSubject, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblSubject, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblNote, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.tbxNote, 1, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.Padding = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(340, 174)
        Me.TableLayoutPanel3.TabIndex = 1
        Me.TableLayoutPanel3.TabStop = True
        '
        'tbxSubject
        '
        Me.tbxSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxSubject.CausesValidation = False
        Me.tbxSubject.Location = New System.Drawing.Point(82, 5)
        Me.tbxSubject.MaxLength = 255
        Me.tbxSubject.MinimumSize = New System.Drawing.Size(4, 24)
        Me.tbxSubject.Name = "tbxSubject"
        Me.tbxSubject.Size = New System.Drawing.Size(253, 20)
        Me.tbxSubject.TabIndex = 4
        '
        'lblSubject
        '
        Me.lblSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSubject.Location = New System.Drawing.Point(5, 5)
        Me.lblSubject.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSubject.MaximumSize = New System.Drawing.Size(71, 24)
        Me.lblSubject.MinimumSize = New System.Drawing.Size(71, 24)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(71, 24)
        Me.lblSubject.TabIndex = 2
        Me.lblSubject.Text = "&Betreff:"
        '
        'lblNote
        '
        Me.lblNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNote.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblNote.Location = New System.Drawing.Point(5, 35)
        Me.lblNote.Margin = New System.Windows.Forms.Padding(3)
        Me.lblNote.MaximumSize = New System.Drawing.Size(0, 24)
        Me.lblNote.MinimumSize = New System.Drawing.Size(71, 0)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(71, 24)
        Me.lblNote.TabIndex = 3
        Me.lblNote.Text = "&Notiz:"
        '
        'tbxNote
        '
        Me.tbxNote.AcceptsReturn = True
        Me.tbxNote.CausesValidation = False
        Me.tbxNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbxNote.Location = New System.Drawing.Point(82, 35)
        Me.tbxNote.Multiline = True
        Me.tbxNote.Name = "tbxNote"
        Me.tbxNote.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbxNote.Size = New System.Drawing.Size(253, 136)
        Me.tbxNote.TabIndex = 5
        '
        'lSelectAsk
        '
        Me.lSelectAsk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lSelectAsk.AutoEllipsis = True
        Me.lSelectAsk.BackColor = System.Drawing.SystemColors.Control
        Me.lSelectAsk.Location = New System.Drawing.Point(0, 13)
        Me.lSelectAsk.Margin = New System.Windows.Forms.Padding(3)
        Me.lSelectAsk.Name = "lSelectAsk"
        Me.lSelectAsk.Size = New System.Drawing.Size(29, 15)
        Me.lSelectAsk.TabIndex = 0
        Me.lSelectAsk.Text = "Select a call  to view its note"
        Me.lSelectAsk.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ToolTip1
        '
        Me.ToolTip1.ShowAlways = True
        '
        'frmNote
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 345)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNote"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Notiz"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel2 As Panel
    Friend WithEvents pNotice As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents tbSubject As TextBox
    Friend WithEvents lSubject As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel6 As Panel
    Friend WithEvents Panel7 As Panel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents tbxSubject As TextBox
    Friend WithEvents lblSubject As Label
    Friend WithEvents lblNote As Label
    Friend WithEvents tbxNote As TextBox
    Friend WithEvents lSelectAsk As Label
    Friend WithEvents lvProtocol As ListView
    Friend WithEvents ilCallIcon As ImageList
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents OK_Button As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cbxSaveRecord As CheckBox
    Friend WithEvents btn_Find As Button
    Friend WithEvents GroupBox4 As GroupBox
End Class
