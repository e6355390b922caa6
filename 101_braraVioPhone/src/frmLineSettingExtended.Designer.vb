<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmLineSettingExtended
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLineSettingExtended))
        Me.grpPhone = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblPhoneOutFilter = New System.Windows.Forms.Label()
        Me.lblPhoneInFilter = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbPhoneInFilterCut = New System.Windows.Forms.TextBox()
        Me.tbPhoneOutFilterCut = New System.Windows.Forms.TextBox()
        Me.tbPhoneInFilterAdd = New System.Windows.Forms.TextBox()
        Me.tbPhoneOutFilterAdd = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPhoneOutPrefix = New System.Windows.Forms.Label()
        Me.tbPhoneOutPrefix = New System.Windows.Forms.TextBox()
        Me.lblPhoneDigits = New System.Windows.Forms.Label()
        Me.tbPhoneDigits = New System.Windows.Forms.TextBox()
        Me.lblPhoneDigitsSec = New System.Windows.Forms.Label()
        Me.grpLocation = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbLocationAreaPrefix = New System.Windows.Forms.TextBox()
        Me.tbLocationInterPrefix = New System.Windows.Forms.TextBox()
        Me.tbLocationCountryPrefix = New System.Windows.Forms.TextBox()
        Me.lblLocationAreaPrefix = New System.Windows.Forms.Label()
        Me.lblLocationInterPrefix = New System.Windows.Forms.Label()
        Me.lblLocationCountryPrefix = New System.Windows.Forms.Label()
        Me.lblLocationAreaPrefixSec = New System.Windows.Forms.Label()
        Me.lblLocationInterPrefixSec = New System.Windows.Forms.Label()
        Me.lblLocationCountryPrefixSec = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpPhone.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grpLocation.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpPhone
        '
        Me.grpPhone.Controls.Add(Me.TableLayoutPanel3)
        Me.grpPhone.Controls.Add(Me.TableLayoutPanel1)
        Me.grpPhone.Location = New System.Drawing.Point(7, 12)
        Me.grpPhone.Name = "grpPhone"
        Me.grpPhone.Size = New System.Drawing.Size(447, 142)
        Me.grpPhone.TabIndex = 0
        Me.grpPhone.TabStop = False
        Me.grpPhone.Text = "Telephone system activity"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 37.96296!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.42593!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.50926!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.65741!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.21296!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label6, 4, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label5, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label4, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblPhoneOutFilter, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lblPhoneInFilter, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label3, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.tbPhoneInFilterCut, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.tbPhoneOutFilterCut, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.tbPhoneInFilterAdd, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.tbPhoneOutFilterAdd, 3, 1)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(6, 75)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(432, 61)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(351, 39)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "hinzufügen "
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(225, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "entfernen"
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(351, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "hinzufügen"
        '
        'lblPhoneOutFilter
        '
        Me.lblPhoneOutFilter.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblPhoneOutFilter.AutoSize = True
        Me.lblPhoneOutFilter.Location = New System.Drawing.Point(32, 39)
        Me.lblPhoneOutFilter.Name = "lblPhoneOutFilter"
        Me.lblPhoneOutFilter.Size = New System.Drawing.Size(129, 13)
        Me.lblPhoneOutFilter.TabIndex = 4
        Me.lblPhoneOutFilter.Text = "On outgoing calls filter out"
        '
        'lblPhoneInFilter
        '
        Me.lblPhoneInFilter.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblPhoneInFilter.AutoSize = True
        Me.lblPhoneInFilter.Location = New System.Drawing.Point(31, 8)
        Me.lblPhoneInFilter.Name = "lblPhoneInFilter"
        Me.lblPhoneInFilter.Size = New System.Drawing.Size(130, 13)
        Me.lblPhoneInFilter.TabIndex = 3
        Me.lblPhoneInFilter.Text = "On incoming calls filter out"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(225, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "entfernen"
        '
        'tbPhoneInFilterCut
        '
        Me.tbPhoneInFilterCut.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneInFilterCut.Location = New System.Drawing.Point(167, 5)
        Me.tbPhoneInFilterCut.Name = "tbPhoneInFilterCut"
        Me.tbPhoneInFilterCut.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneInFilterCut.TabIndex = 8
        '
        'tbPhoneOutFilterCut
        '
        Me.tbPhoneOutFilterCut.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneOutFilterCut.Location = New System.Drawing.Point(167, 35)
        Me.tbPhoneOutFilterCut.Name = "tbPhoneOutFilterCut"
        Me.tbPhoneOutFilterCut.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneOutFilterCut.TabIndex = 10
        '
        'tbPhoneInFilterAdd
        '
        Me.tbPhoneInFilterAdd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneInFilterAdd.Location = New System.Drawing.Point(292, 5)
        Me.tbPhoneInFilterAdd.Name = "tbPhoneInFilterAdd"
        Me.tbPhoneInFilterAdd.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneInFilterAdd.TabIndex = 9
        '
        'tbPhoneOutFilterAdd
        '
        Me.tbPhoneOutFilterAdd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneOutFilterAdd.Location = New System.Drawing.Point(292, 35)
        Me.tbPhoneOutFilterAdd.Name = "tbPhoneOutFilterAdd"
        Me.tbPhoneOutFilterAdd.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneOutFilterAdd.TabIndex = 11
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.89815!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.65741!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.2389!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblPhoneOutPrefix, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.tbPhoneOutPrefix, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPhoneDigits, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.tbPhoneDigits, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPhoneDigitsSec, 2, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(432, 58)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lblPhoneOutPrefix
        '
        Me.lblPhoneOutPrefix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblPhoneOutPrefix.AutoSize = True
        Me.lblPhoneOutPrefix.Location = New System.Drawing.Point(215, 8)
        Me.lblPhoneOutPrefix.Name = "lblPhoneOutPrefix"
        Me.lblPhoneOutPrefix.Size = New System.Drawing.Size(71, 13)
        Me.lblPhoneOutPrefix.TabIndex = 0
        Me.lblPhoneOutPrefix.Text = "Dial-out prefix"
        '
        'tbPhoneOutPrefix
        '
        Me.tbPhoneOutPrefix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneOutPrefix.Location = New System.Drawing.Point(292, 4)
        Me.tbPhoneOutPrefix.MaxLength = 2
        Me.tbPhoneOutPrefix.Name = "tbPhoneOutPrefix"
        Me.tbPhoneOutPrefix.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneOutPrefix.TabIndex = 1
        '
        'lblPhoneDigits
        '
        Me.lblPhoneDigits.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblPhoneDigits.AutoSize = True
        Me.lblPhoneDigits.Location = New System.Drawing.Point(174, 37)
        Me.lblPhoneDigits.Name = "lblPhoneDigits"
        Me.lblPhoneDigits.Size = New System.Drawing.Size(112, 13)
        Me.lblPhoneDigits.TabIndex = 2
        Me.lblPhoneDigits.Text = "Use prefix if more then"
        '
        'tbPhoneDigits
        '
        Me.tbPhoneDigits.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbPhoneDigits.Location = New System.Drawing.Point(292, 33)
        Me.tbPhoneDigits.MaxLength = 1
        Me.tbPhoneDigits.Name = "tbPhoneDigits"
        Me.tbPhoneDigits.Size = New System.Drawing.Size(48, 20)
        Me.tbPhoneDigits.TabIndex = 6
        '
        'lblPhoneDigitsSec
        '
        Me.lblPhoneDigitsSec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblPhoneDigitsSec.AutoSize = True
        Me.lblPhoneDigitsSec.Location = New System.Drawing.Point(351, 37)
        Me.lblPhoneDigitsSec.Name = "lblPhoneDigitsSec"
        Me.lblPhoneDigitsSec.Size = New System.Drawing.Size(37, 13)
        Me.lblPhoneDigitsSec.TabIndex = 10
        Me.lblPhoneDigitsSec.Text = "digit(s)"
        '
        'grpLocation
        '
        Me.grpLocation.Controls.Add(Me.TableLayoutPanel2)
        Me.grpLocation.Location = New System.Drawing.Point(7, 160)
        Me.grpLocation.Name = "grpLocation"
        Me.grpLocation.Size = New System.Drawing.Size(447, 111)
        Me.grpLocation.TabIndex = 1
        Me.grpLocation.TabStop = False
        Me.grpLocation.Text = "Location"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.89815!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.42593!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.44444!))
        Me.TableLayoutPanel2.Controls.Add(Me.tbLocationAreaPrefix, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.tbLocationInterPrefix, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.tbLocationCountryPrefix, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationAreaPrefix, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationInterPrefix, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationCountryPrefix, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationAreaPrefixSec, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationInterPrefixSec, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblLocationCountryPrefixSec, 2, 2)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(432, 85)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'tbLocationAreaPrefix
        '
        Me.tbLocationAreaPrefix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbLocationAreaPrefix.Location = New System.Drawing.Point(292, 4)
        Me.tbLocationAreaPrefix.MaxLength = 6
        Me.tbLocationAreaPrefix.Name = "tbLocationAreaPrefix"
        Me.tbLocationAreaPrefix.Size = New System.Drawing.Size(48, 20)
        Me.tbLocationAreaPrefix.TabIndex = 0
        '
        'tbLocationInterPrefix
        '
        Me.tbLocationInterPrefix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbLocationInterPrefix.Location = New System.Drawing.Point(292, 32)
        Me.tbLocationInterPrefix.MaxLength = 4
        Me.tbLocationInterPrefix.Name = "tbLocationInterPrefix"
        Me.tbLocationInterPrefix.Size = New System.Drawing.Size(48, 20)
        Me.tbLocationInterPrefix.TabIndex = 1
        '
        'tbLocationCountryPrefix
        '
        Me.tbLocationCountryPrefix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tbLocationCountryPrefix.Location = New System.Drawing.Point(292, 60)
        Me.tbLocationCountryPrefix.MaxLength = 4
        Me.tbLocationCountryPrefix.Name = "tbLocationCountryPrefix"
        Me.tbLocationCountryPrefix.Size = New System.Drawing.Size(48, 20)
        Me.tbLocationCountryPrefix.TabIndex = 2
        '
        'lblLocationAreaPrefix
        '
        Me.lblLocationAreaPrefix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblLocationAreaPrefix.AutoSize = True
        Me.lblLocationAreaPrefix.Location = New System.Drawing.Point(229, 7)
        Me.lblLocationAreaPrefix.Name = "lblLocationAreaPrefix"
        Me.lblLocationAreaPrefix.Size = New System.Drawing.Size(57, 13)
        Me.lblLocationAreaPrefix.TabIndex = 3
        Me.lblLocationAreaPrefix.Text = "Own prefix"
        '
        'lblLocationInterPrefix
        '
        Me.lblLocationInterPrefix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblLocationInterPrefix.AutoSize = True
        Me.lblLocationInterPrefix.Location = New System.Drawing.Point(193, 35)
        Me.lblLocationInterPrefix.Name = "lblLocationInterPrefix"
        Me.lblLocationInterPrefix.Size = New System.Drawing.Size(93, 13)
        Me.lblLocationInterPrefix.TabIndex = 4
        Me.lblLocationInterPrefix.Text = "International prefix"
        '
        'lblLocationCountryPrefix
        '
        Me.lblLocationCountryPrefix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblLocationCountryPrefix.AutoSize = True
        Me.lblLocationCountryPrefix.Location = New System.Drawing.Point(192, 64)
        Me.lblLocationCountryPrefix.Name = "lblLocationCountryPrefix"
        Me.lblLocationCountryPrefix.Size = New System.Drawing.Size(94, 13)
        Me.lblLocationCountryPrefix.TabIndex = 5
        Me.lblLocationCountryPrefix.Text = "Own country code"
        '
        'lblLocationAreaPrefixSec
        '
        Me.lblLocationAreaPrefixSec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocationAreaPrefixSec.AutoSize = True
        Me.lblLocationAreaPrefixSec.Location = New System.Drawing.Point(350, 7)
        Me.lblLocationAreaPrefixSec.Name = "lblLocationAreaPrefixSec"
        Me.lblLocationAreaPrefixSec.Size = New System.Drawing.Size(52, 13)
        Me.lblLocationAreaPrefixSec.TabIndex = 6
        Me.lblLocationAreaPrefixSec.Text = "(e.g. 123)"
        '
        'lblLocationInterPrefixSec
        '
        Me.lblLocationInterPrefixSec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocationInterPrefixSec.AutoSize = True
        Me.lblLocationInterPrefixSec.Location = New System.Drawing.Point(350, 35)
        Me.lblLocationInterPrefixSec.Name = "lblLocationInterPrefixSec"
        Me.lblLocationInterPrefixSec.Size = New System.Drawing.Size(46, 13)
        Me.lblLocationInterPrefixSec.TabIndex = 7
        Me.lblLocationInterPrefixSec.Text = "(e.g. 00)"
        '
        'lblLocationCountryPrefixSec
        '
        Me.lblLocationCountryPrefixSec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLocationCountryPrefixSec.AutoSize = True
        Me.lblLocationCountryPrefixSec.Location = New System.Drawing.Point(350, 64)
        Me.lblLocationCountryPrefixSec.Name = "lblLocationCountryPrefixSec"
        Me.lblLocationCountryPrefixSec.Size = New System.Drawing.Size(79, 13)
        Me.lblLocationCountryPrefixSec.TabIndex = 8
        Me.lblLocationCountryPrefixSec.Text = "(e.g. 44 for UK)"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(379, 277)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(277, 277)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmLineSettingExtended
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(462, 307)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpLocation)
        Me.Controls.Add(Me.grpPhone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLineSettingExtended"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLineSettingExtended"
        Me.grpPhone.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.grpLocation.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpPhone As System.Windows.Forms.GroupBox
    Friend WithEvents grpLocation As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblPhoneOutPrefix As System.Windows.Forms.Label
    Friend WithEvents tbPhoneOutPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblPhoneDigits As System.Windows.Forms.Label
    Friend WithEvents lblPhoneInFilter As System.Windows.Forms.Label
    Friend WithEvents lblPhoneOutFilter As System.Windows.Forms.Label
    Friend WithEvents tbPhoneDigits As System.Windows.Forms.TextBox
    Friend WithEvents lblPhoneDigitsSec As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbLocationAreaPrefix As System.Windows.Forms.TextBox
    Friend WithEvents tbLocationInterPrefix As System.Windows.Forms.TextBox
    Friend WithEvents tbLocationCountryPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblLocationAreaPrefix As System.Windows.Forms.Label
    Friend WithEvents lblLocationInterPrefix As System.Windows.Forms.Label
    Friend WithEvents lblLocationCountryPrefix As System.Windows.Forms.Label
    Friend WithEvents lblLocationAreaPrefixSec As System.Windows.Forms.Label
    Friend WithEvents lblLocationInterPrefixSec As System.Windows.Forms.Label
    Friend WithEvents lblLocationCountryPrefixSec As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbPhoneInFilterCut As System.Windows.Forms.TextBox
    Friend WithEvents tbPhoneOutFilterCut As System.Windows.Forms.TextBox
    Friend WithEvents tbPhoneInFilterAdd As System.Windows.Forms.TextBox
    Friend WithEvents tbPhoneOutFilterAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
