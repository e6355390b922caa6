<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.Help_Button = New System.Windows.Forms.Button
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.tpUser = New System.Windows.Forms.TabPage
        Me.lLimit = New System.Windows.Forms.Label
        Me.tbLimit = New System.Windows.Forms.TextBox
        Me.cbLimit = New System.Windows.Forms.CheckBox
        Me.line = New System.Windows.Forms.GroupBox
        Me.cbUserDelete = New System.Windows.Forms.CheckBox
        Me.lbTable = New System.Windows.Forms.ListBox
        Me.lUserDefined = New System.Windows.Forms.Label
        Me.OptionTabControl = New System.Windows.Forms.TabControl
        Me.tpTapi = New System.Windows.Forms.TabPage
        Me.Settings_Button1 = New System.Windows.Forms.Button
        Me.rbSaveUser = New System.Windows.Forms.RadioButton
        Me.rbSaveMachine = New System.Windows.Forms.RadioButton
        Me.lSave = New System.Windows.Forms.Label
        Me.cbDispplayIncoming = New System.Windows.Forms.CheckBox
        Me.tbLengthInternal = New System.Windows.Forms.TextBox
        Me.lLengthInternal = New System.Windows.Forms.Label
        Me.cbPBX = New System.Windows.Forms.CheckBox
        Me.Perform_Button = New System.Windows.Forms.Button
        Me.cbAddress = New System.Windows.Forms.ComboBox
        Me.lAddress = New System.Windows.Forms.Label
        Me.Configure_Button = New System.Windows.Forms.Button
        Me.cbLines = New System.Windows.Forms.ComboBox
        Me.lLine = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.tpPhone = New System.Windows.Forms.TabPage
        Me.pMapCustom = New System.Windows.Forms.Panel
        Me.pConvert = New System.Windows.Forms.Panel
        Me.cbOutConvSearch = New System.Windows.Forms.ComboBox
        Me.cbOutConvExNr = New System.Windows.Forms.ComboBox
        Me.lConvOut = New System.Windows.Forms.Label
        Me.cbOutConInNr = New System.Windows.Forms.ComboBox
        Me.cbInConSearch = New System.Windows.Forms.ComboBox
        Me.cbInConExNr = New System.Windows.Forms.ComboBox
        Me.lConvIn = New System.Windows.Forms.Label
        Me.cbInConInNr = New System.Windows.Forms.ComboBox
        Me.cbOutSearch = New System.Windows.Forms.ComboBox
        Me.cbOutExNr = New System.Windows.Forms.ComboBox
        Me.cbOutInNr = New System.Windows.Forms.ComboBox
        Me.lOutSearch = New System.Windows.Forms.Label
        Me.lOutExNr = New System.Windows.Forms.Label
        Me.lOutInNr = New System.Windows.Forms.Label
        Me.cbInSearch = New System.Windows.Forms.ComboBox
        Me.cbInExNr = New System.Windows.Forms.ComboBox
        Me.cbInInNr = New System.Windows.Forms.ComboBox
        Me.lOutnbound = New System.Windows.Forms.Label
        Me.lInSearch = New System.Windows.Forms.Label
        Me.lInExNr = New System.Windows.Forms.Label
        Me.lInInNr = New System.Windows.Forms.Label
        Me.lInbound = New System.Windows.Forms.Label
        Me.rbMapCustom = New System.Windows.Forms.RadioButton
        Me.rbMapDefault = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tpIncoming = New System.Windows.Forms.TabPage
        Me.Delete_Button = New System.Windows.Forms.Button
        Me.Edit_Button = New System.Windows.Forms.Button
        Me.New_Button = New System.Windows.Forms.Button
        Me.lvDescriptIncoming = New System.Windows.Forms.ListView
        Me.lDescribeList = New System.Windows.Forms.Label
        Me.cbRestoreIncoming = New System.Windows.Forms.CheckBox
        Me.cbKeepUntaken = New System.Windows.Forms.CheckBox
        Me.cbNotifiIncoming = New System.Windows.Forms.CheckBox
        Me.tpDatabase = New System.Windows.Forms.TabPage
        Me.lbTablesSaving = New System.Windows.Forms.ListBox
        Me.tbUserDirectDial = New System.Windows.Forms.TextBox
        Me.lUserDirectDial = New System.Windows.Forms.Label
        Me.lTableSaving = New System.Windows.Forms.Label
        Me.dbTablesDelete_Button = New System.Windows.Forms.Button
        Me.dbTablesEdit_Button = New System.Windows.Forms.Button
        Me.dbTablesNew_Button = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.tpSearch = New System.Windows.Forms.TabPage
        Me.SearchListDown_Button = New System.Windows.Forms.Button
        Me.SearchListUp_Button = New System.Windows.Forms.Button
        Me.lMove = New System.Windows.Forms.Label
        Me.SearchDelete_Button = New System.Windows.Forms.Button
        Me.SearchEdit_Button = New System.Windows.Forms.Button
        Me.SearchNew_Button = New System.Windows.Forms.Button
        Me.lvSearch = New System.Windows.Forms.ListView
        Me.lSearchKey = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.tpHotKeys = New System.Windows.Forms.TabPage
        Me.gbDescript = New System.Windows.Forms.GroupBox
        Me.btnResetHotKeys = New System.Windows.Forms.Button
        Me.chkUseHotKeys = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.cbFocus = New System.Windows.Forms.ComboBox
        Me.cbAnswer = New System.Windows.Forms.ComboBox
        Me.cbDrop = New System.Windows.Forms.ComboBox
        Me.lFocus = New System.Windows.Forms.Label
        Me.lAnswer = New System.Windows.Forms.Label
        Me.lDrop = New System.Windows.Forms.Label
        Me.lCall = New System.Windows.Forms.Label
        Me.cbCall = New System.Windows.Forms.ComboBox
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tpUser.SuspendLayout()
        Me.OptionTabControl.SuspendLayout()
        Me.tpTapi.SuspendLayout()
        Me.tpPhone.SuspendLayout()
        Me.pMapCustom.SuspendLayout()
        Me.pConvert.SuspendLayout()
        Me.tpIncoming.SuspendLayout()
        Me.tpDatabase.SuspendLayout()
        Me.tpSearch.SuspendLayout()
        Me.tpHotKeys.SuspendLayout()
        Me.gbDescript.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(1, 289)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(419, 35)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Help_Button, 0, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 4)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(81, 28)
        Me.TableLayoutPanel3.TabIndex = 2
        '
        'Help_Button
        '
        Me.Help_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Help_Button.Location = New System.Drawing.Point(3, 3)
        Me.Help_Button.Name = "Help_Button"
        Me.Help_Button.Size = New System.Drawing.Size(75, 22)
        Me.Help_Button.TabIndex = 2
        Me.Help_Button.Text = "Help"
        Me.Help_Button.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(270, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'tpUser
        '
        Me.tpUser.Controls.Add(Me.lLimit)
        Me.tpUser.Controls.Add(Me.tbLimit)
        Me.tpUser.Controls.Add(Me.cbLimit)
        Me.tpUser.Controls.Add(Me.line)
        Me.tpUser.Controls.Add(Me.cbUserDelete)
        Me.tpUser.Controls.Add(Me.lbTable)
        Me.tpUser.Controls.Add(Me.lUserDefined)
        Me.tpUser.Location = New System.Drawing.Point(4, 22)
        Me.tpUser.Name = "tpUser"
        Me.tpUser.Padding = New System.Windows.Forms.Padding(3)
        Me.tpUser.Size = New System.Drawing.Size(401, 258)
        Me.tpUser.TabIndex = 0
        Me.tpUser.Text = "User Defined"
        Me.tpUser.UseVisualStyleBackColor = True
        '
        'lLimit
        '
        Me.lLimit.AutoSize = True
        Me.lLimit.Location = New System.Drawing.Point(164, 223)
        Me.lLimit.Name = "lLimit"
        Me.lLimit.Size = New System.Drawing.Size(38, 13)
        Me.lLimit.TabIndex = 6
        Me.lLimit.Text = "entries"
        '
        'tbLimit
        '
        Me.tbLimit.Enabled = False
        Me.tbLimit.Location = New System.Drawing.Point(120, 219)
        Me.tbLimit.MaxLength = 5
        Me.tbLimit.Name = "tbLimit"
        Me.tbLimit.Size = New System.Drawing.Size(38, 20)
        Me.tbLimit.TabIndex = 5
        Me.tbLimit.Text = "25"
        '
        'cbLimit
        '
        Me.cbLimit.AutoSize = True
        Me.cbLimit.Location = New System.Drawing.Point(12, 221)
        Me.cbLimit.Name = "cbLimit"
        Me.cbLimit.Size = New System.Drawing.Size(111, 17)
        Me.cbLimit.TabIndex = 4
        Me.cbLimit.Text = "Limit call &history to"
        Me.cbLimit.UseVisualStyleBackColor = True
        '
        'line
        '
        Me.line.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.line.Location = New System.Drawing.Point(12, 213)
        Me.line.Name = "line"
        Me.line.Size = New System.Drawing.Size(378, 2)
        Me.line.TabIndex = 3
        Me.line.TabStop = False
        Me.line.Text = "_"
        '
        'cbUserDelete
        '
        Me.cbUserDelete.AutoSize = True
        Me.cbUserDelete.Location = New System.Drawing.Point(12, 190)
        Me.cbUserDelete.Name = "cbUserDelete"
        Me.cbUserDelete.Size = New System.Drawing.Size(162, 17)
        Me.cbUserDelete.TabIndex = 2
        Me.cbUserDelete.Text = "&Delete Call Data at Alocation"
        Me.cbUserDelete.UseVisualStyleBackColor = True
        '
        'lbTable
        '
        Me.lbTable.FormattingEnabled = True
        Me.lbTable.Location = New System.Drawing.Point(12, 49)
        Me.lbTable.Name = "lbTable"
        Me.lbTable.Size = New System.Drawing.Size(279, 134)
        Me.lbTable.Sorted = True
        Me.lbTable.TabIndex = 1
        '
        'lUserDefined
        '
        Me.lUserDefined.Location = New System.Drawing.Point(9, 19)
        Me.lUserDefined.Name = "lUserDefined"
        Me.lUserDefined.Size = New System.Drawing.Size(292, 27)
        Me.lUserDefined.TabIndex = 0
        Me.lUserDefined.Text = "&The entry marked is a default for table selection when saving call data."
        '
        'OptionTabControl
        '
        Me.OptionTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionTabControl.Controls.Add(Me.tpUser)
        Me.OptionTabControl.Controls.Add(Me.tpTapi)
        Me.OptionTabControl.Controls.Add(Me.tpPhone)
        Me.OptionTabControl.Controls.Add(Me.tpIncoming)
        Me.OptionTabControl.Controls.Add(Me.tpDatabase)
        Me.OptionTabControl.Controls.Add(Me.tpSearch)
        Me.OptionTabControl.Controls.Add(Me.tpHotKeys)
        Me.OptionTabControl.Location = New System.Drawing.Point(6, 5)
        Me.OptionTabControl.Name = "OptionTabControl"
        Me.OptionTabControl.SelectedIndex = 0
        Me.OptionTabControl.Size = New System.Drawing.Size(409, 284)
        Me.OptionTabControl.TabIndex = 2
        '
        'tpTapi
        '
        Me.tpTapi.Controls.Add(Me.Settings_Button1)
        Me.tpTapi.Controls.Add(Me.rbSaveUser)
        Me.tpTapi.Controls.Add(Me.rbSaveMachine)
        Me.tpTapi.Controls.Add(Me.lSave)
        Me.tpTapi.Controls.Add(Me.cbDispplayIncoming)
        Me.tpTapi.Controls.Add(Me.tbLengthInternal)
        Me.tpTapi.Controls.Add(Me.lLengthInternal)
        Me.tpTapi.Controls.Add(Me.cbPBX)
        Me.tpTapi.Controls.Add(Me.Perform_Button)
        Me.tpTapi.Controls.Add(Me.cbAddress)
        Me.tpTapi.Controls.Add(Me.lAddress)
        Me.tpTapi.Controls.Add(Me.Configure_Button)
        Me.tpTapi.Controls.Add(Me.cbLines)
        Me.tpTapi.Controls.Add(Me.lLine)
        Me.tpTapi.Controls.Add(Me.GroupBox2)
        Me.tpTapi.Controls.Add(Me.GroupBox1)
        Me.tpTapi.Location = New System.Drawing.Point(4, 22)
        Me.tpTapi.Name = "tpTapi"
        Me.tpTapi.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTapi.Size = New System.Drawing.Size(401, 258)
        Me.tpTapi.TabIndex = 1
        Me.tpTapi.Text = "TAPI"
        Me.tpTapi.UseVisualStyleBackColor = True
        '
        'Settings_Button1
        '
        Me.Settings_Button1.Enabled = False
        Me.Settings_Button1.Location = New System.Drawing.Point(166, 36)
        Me.Settings_Button1.Name = "Settings_Button1"
        Me.Settings_Button1.Size = New System.Drawing.Size(89, 23)
        Me.Settings_Button1.TabIndex = 16
        Me.Settings_Button1.Text = "Se&ttings..."
        Me.Settings_Button1.UseVisualStyleBackColor = True
        '
        'rbSaveUser
        '
        Me.rbSaveUser.AutoSize = True
        Me.rbSaveUser.Location = New System.Drawing.Point(194, 228)
        Me.rbSaveUser.Name = "rbSaveUser"
        Me.rbSaveUser.Size = New System.Drawing.Size(98, 17)
        Me.rbSaveUser.TabIndex = 15
        Me.rbSaveUser.Text = "on a &User Base"
        Me.rbSaveUser.UseVisualStyleBackColor = True
        '
        'rbSaveMachine
        '
        Me.rbSaveMachine.AutoSize = True
        Me.rbSaveMachine.Checked = True
        Me.rbSaveMachine.Location = New System.Drawing.Point(194, 208)
        Me.rbSaveMachine.Name = "rbSaveMachine"
        Me.rbSaveMachine.Size = New System.Drawing.Size(117, 17)
        Me.rbSaveMachine.TabIndex = 14
        Me.rbSaveMachine.TabStop = True
        Me.rbSaveMachine.Text = "on a &Machine Base"
        Me.rbSaveMachine.UseVisualStyleBackColor = True
        '
        'lSave
        '
        Me.lSave.AutoSize = True
        Me.lSave.Location = New System.Drawing.Point(8, 210)
        Me.lSave.Name = "lSave"
        Me.lSave.Size = New System.Drawing.Size(95, 13)
        Me.lSave.TabIndex = 13
        Me.lSave.Text = "&Save this Settings:"
        '
        'cbDispplayIncoming
        '
        Me.cbDispplayIncoming.AutoSize = True
        Me.cbDispplayIncoming.Location = New System.Drawing.Point(11, 170)
        Me.cbDispplayIncoming.Name = "cbDispplayIncoming"
        Me.cbDispplayIncoming.Size = New System.Drawing.Size(274, 17)
        Me.cbDispplayIncoming.TabIndex = 12
        Me.cbDispplayIncoming.Text = "Display Incoming &Number (CLIP) in Canonical Format"
        Me.cbDispplayIncoming.UseVisualStyleBackColor = True
        '
        'tbLengthInternal
        '
        Me.tbLengthInternal.Location = New System.Drawing.Point(194, 151)
        Me.tbLengthInternal.MaxLength = 1
        Me.tbLengthInternal.Name = "tbLengthInternal"
        Me.tbLengthInternal.Size = New System.Drawing.Size(25, 20)
        Me.tbLengthInternal.TabIndex = 11
        Me.tbLengthInternal.Text = "6"
        '
        'lLengthInternal
        '
        Me.lLengthInternal.AutoSize = True
        Me.lLengthInternal.Location = New System.Drawing.Point(30, 154)
        Me.lLengthInternal.Name = "lLengthInternal"
        Me.lLengthInternal.Size = New System.Drawing.Size(134, 13)
        Me.lLengthInternal.TabIndex = 10
        Me.lLengthInternal.Text = "Length of &internal Numbers"
        '
        'cbPBX
        '
        Me.cbPBX.AutoSize = True
        Me.cbPBX.Location = New System.Drawing.Point(11, 137)
        Me.cbPBX.Name = "cbPBX"
        Me.cbPBX.Size = New System.Drawing.Size(47, 17)
        Me.cbPBX.TabIndex = 9
        Me.cbPBX.Text = "&PBX"
        Me.cbPBX.UseVisualStyleBackColor = True
        '
        'Perform_Button
        '
        Me.Perform_Button.Enabled = False
        Me.Perform_Button.Location = New System.Drawing.Point(69, 92)
        Me.Perform_Button.Name = "Perform_Button"
        Me.Perform_Button.Size = New System.Drawing.Size(119, 22)
        Me.Perform_Button.TabIndex = 6
        Me.Perform_Button.Text = "Performance &Features"
        Me.Perform_Button.UseVisualStyleBackColor = True
        '
        'cbAddress
        '
        Me.cbAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAddress.FormattingEnabled = True
        Me.cbAddress.Location = New System.Drawing.Point(69, 65)
        Me.cbAddress.Name = "cbAddress"
        Me.cbAddress.Size = New System.Drawing.Size(321, 21)
        Me.cbAddress.TabIndex = 5
        '
        'lAddress
        '
        Me.lAddress.AutoSize = True
        Me.lAddress.Location = New System.Drawing.Point(8, 68)
        Me.lAddress.Name = "lAddress"
        Me.lAddress.Size = New System.Drawing.Size(48, 13)
        Me.lAddress.TabIndex = 4
        Me.lAddress.Text = "&Address:"
        '
        'Configure_Button
        '
        Me.Configure_Button.Enabled = False
        Me.Configure_Button.Location = New System.Drawing.Point(69, 36)
        Me.Configure_Button.Name = "Configure_Button"
        Me.Configure_Button.Size = New System.Drawing.Size(90, 23)
        Me.Configure_Button.TabIndex = 2
        Me.Configure_Button.Text = "&Configure..."
        Me.Configure_Button.UseVisualStyleBackColor = True
        '
        'cbLines
        '
        Me.cbLines.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLines.FormattingEnabled = True
        Me.cbLines.Location = New System.Drawing.Point(69, 12)
        Me.cbLines.Name = "cbLines"
        Me.cbLines.Size = New System.Drawing.Size(321, 21)
        Me.cbLines.TabIndex = 1
        '
        'lLine
        '
        Me.lLine.AutoSize = True
        Me.lLine.Location = New System.Drawing.Point(8, 15)
        Me.lLine.Name = "lLine"
        Me.lLine.Size = New System.Drawing.Size(30, 13)
        Me.lLine.TabIndex = 0
        Me.lLine.Text = "&Line:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(11, 201)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(378, 2)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "_"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(11, 129)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(378, 2)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "_"
        Me.GroupBox1.Visible = False
        '
        'tpPhone
        '
        Me.tpPhone.Controls.Add(Me.pMapCustom)
        Me.tpPhone.Controls.Add(Me.rbMapCustom)
        Me.tpPhone.Controls.Add(Me.rbMapDefault)
        Me.tpPhone.Controls.Add(Me.GroupBox3)
        Me.tpPhone.Location = New System.Drawing.Point(4, 22)
        Me.tpPhone.Name = "tpPhone"
        Me.tpPhone.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPhone.Size = New System.Drawing.Size(401, 258)
        Me.tpPhone.TabIndex = 2
        Me.tpPhone.Text = "Phone numbers"
        Me.tpPhone.UseVisualStyleBackColor = True
        '
        'pMapCustom
        '
        Me.pMapCustom.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pMapCustom.Controls.Add(Me.pConvert)
        Me.pMapCustom.Controls.Add(Me.cbOutSearch)
        Me.pMapCustom.Controls.Add(Me.cbOutExNr)
        Me.pMapCustom.Controls.Add(Me.cbOutInNr)
        Me.pMapCustom.Controls.Add(Me.lOutSearch)
        Me.pMapCustom.Controls.Add(Me.lOutExNr)
        Me.pMapCustom.Controls.Add(Me.lOutInNr)
        Me.pMapCustom.Controls.Add(Me.cbInSearch)
        Me.pMapCustom.Controls.Add(Me.cbInExNr)
        Me.pMapCustom.Controls.Add(Me.cbInInNr)
        Me.pMapCustom.Controls.Add(Me.lOutnbound)
        Me.pMapCustom.Controls.Add(Me.lInSearch)
        Me.pMapCustom.Controls.Add(Me.lInExNr)
        Me.pMapCustom.Controls.Add(Me.lInInNr)
        Me.pMapCustom.Controls.Add(Me.lInbound)
        Me.pMapCustom.Enabled = False
        Me.pMapCustom.Location = New System.Drawing.Point(2, 69)
        Me.pMapCustom.Name = "pMapCustom"
        Me.pMapCustom.Size = New System.Drawing.Size(398, 188)
        Me.pMapCustom.TabIndex = 10
        '
        'pConvert
        '
        Me.pConvert.Controls.Add(Me.cbOutConvSearch)
        Me.pConvert.Controls.Add(Me.cbOutConvExNr)
        Me.pConvert.Controls.Add(Me.lConvOut)
        Me.pConvert.Controls.Add(Me.cbOutConInNr)
        Me.pConvert.Controls.Add(Me.cbInConSearch)
        Me.pConvert.Controls.Add(Me.cbInConExNr)
        Me.pConvert.Controls.Add(Me.lConvIn)
        Me.pConvert.Controls.Add(Me.cbInConInNr)
        Me.pConvert.Location = New System.Drawing.Point(215, 0)
        Me.pConvert.Name = "pConvert"
        Me.pConvert.Size = New System.Drawing.Size(182, 187)
        Me.pConvert.TabIndex = 15
        '
        'cbOutConvSearch
        '
        Me.cbOutConvSearch.FormattingEnabled = True
        Me.cbOutConvSearch.Items.AddRange(New Object() {"<none>"})
        Me.cbOutConvSearch.Location = New System.Drawing.Point(9, 158)
        Me.cbOutConvSearch.Name = "cbOutConvSearch"
        Me.cbOutConvSearch.Size = New System.Drawing.Size(155, 21)
        Me.cbOutConvSearch.TabIndex = 7
        Me.cbOutConvSearch.Text = "<none>"
        '
        'cbOutConvExNr
        '
        Me.cbOutConvExNr.FormattingEnabled = True
        Me.cbOutConvExNr.Items.AddRange(New Object() {"<none>"})
        Me.cbOutConvExNr.Location = New System.Drawing.Point(9, 135)
        Me.cbOutConvExNr.Name = "cbOutConvExNr"
        Me.cbOutConvExNr.Size = New System.Drawing.Size(155, 21)
        Me.cbOutConvExNr.TabIndex = 6
        Me.cbOutConvExNr.Text = "<none>"
        '
        'lConvOut
        '
        Me.lConvOut.AutoSize = True
        Me.lConvOut.Location = New System.Drawing.Point(6, 93)
        Me.lConvOut.Name = "lConvOut"
        Me.lConvOut.Size = New System.Drawing.Size(60, 13)
        Me.lConvOut.TabIndex = 5
        Me.lConvOut.Text = "Conversion"
        '
        'cbOutConInNr
        '
        Me.cbOutConInNr.FormattingEnabled = True
        Me.cbOutConInNr.Items.AddRange(New Object() {"<none>"})
        Me.cbOutConInNr.Location = New System.Drawing.Point(9, 112)
        Me.cbOutConInNr.Name = "cbOutConInNr"
        Me.cbOutConInNr.Size = New System.Drawing.Size(155, 21)
        Me.cbOutConInNr.TabIndex = 4
        Me.cbOutConInNr.Text = "<none>"
        '
        'cbInConSearch
        '
        Me.cbInConSearch.FormattingEnabled = True
        Me.cbInConSearch.Items.AddRange(New Object() {"<none>"})
        Me.cbInConSearch.Location = New System.Drawing.Point(9, 70)
        Me.cbInConSearch.Name = "cbInConSearch"
        Me.cbInConSearch.Size = New System.Drawing.Size(155, 21)
        Me.cbInConSearch.TabIndex = 3
        Me.cbInConSearch.Text = "<none>"
        '
        'cbInConExNr
        '
        Me.cbInConExNr.FormattingEnabled = True
        Me.cbInConExNr.Items.AddRange(New Object() {"<none>"})
        Me.cbInConExNr.Location = New System.Drawing.Point(9, 47)
        Me.cbInConExNr.Name = "cbInConExNr"
        Me.cbInConExNr.Size = New System.Drawing.Size(155, 21)
        Me.cbInConExNr.TabIndex = 2
        Me.cbInConExNr.Text = "<none>"
        '
        'lConvIn
        '
        Me.lConvIn.AutoSize = True
        Me.lConvIn.Location = New System.Drawing.Point(6, 5)
        Me.lConvIn.Name = "lConvIn"
        Me.lConvIn.Size = New System.Drawing.Size(60, 13)
        Me.lConvIn.TabIndex = 1
        Me.lConvIn.Text = "Conversion"
        '
        'cbInConInNr
        '
        Me.cbInConInNr.FormattingEnabled = True
        Me.cbInConInNr.Items.AddRange(New Object() {"<none>"})
        Me.cbInConInNr.Location = New System.Drawing.Point(9, 24)
        Me.cbInConInNr.Name = "cbInConInNr"
        Me.cbInConInNr.Size = New System.Drawing.Size(155, 21)
        Me.cbInConInNr.TabIndex = 0
        Me.cbInConInNr.Text = "<none>"
        '
        'cbOutSearch
        '
        Me.cbOutSearch.FormattingEnabled = True
        Me.cbOutSearch.Items.AddRange(New Object() {"Address", "CalledID", "CalledIDName", "CallerID*", "PhoneNo"})
        Me.cbOutSearch.Location = New System.Drawing.Point(122, 158)
        Me.cbOutSearch.Name = "cbOutSearch"
        Me.cbOutSearch.Size = New System.Drawing.Size(93, 21)
        Me.cbOutSearch.Sorted = True
        Me.cbOutSearch.TabIndex = 14
        Me.cbOutSearch.Text = "CallerID*"
        '
        'cbOutExNr
        '
        Me.cbOutExNr.FormattingEnabled = True
        Me.cbOutExNr.Items.AddRange(New Object() {"Address", "CalledID", "CalledIDName", "CallerID", "PhoneNo*"})
        Me.cbOutExNr.Location = New System.Drawing.Point(122, 135)
        Me.cbOutExNr.Name = "cbOutExNr"
        Me.cbOutExNr.Size = New System.Drawing.Size(93, 21)
        Me.cbOutExNr.TabIndex = 13
        Me.cbOutExNr.Text = "PhoneNo*"
        '
        'cbOutInNr
        '
        Me.cbOutInNr.FormattingEnabled = True
        Me.cbOutInNr.Items.AddRange(New Object() {"Address*", "CalledID", "CalledIDName", "CallerID", "PhoneNo"})
        Me.cbOutInNr.Location = New System.Drawing.Point(122, 112)
        Me.cbOutInNr.Name = "cbOutInNr"
        Me.cbOutInNr.Size = New System.Drawing.Size(93, 21)
        Me.cbOutInNr.Sorted = True
        Me.cbOutInNr.TabIndex = 12
        Me.cbOutInNr.Text = "Address*"
        '
        'lOutSearch
        '
        Me.lOutSearch.AutoSize = True
        Me.lOutSearch.Location = New System.Drawing.Point(32, 161)
        Me.lOutSearch.Name = "lOutSearch"
        Me.lOutSearch.Size = New System.Drawing.Size(44, 13)
        Me.lOutSearch.TabIndex = 11
        Me.lOutSearch.Text = "&Search:"
        '
        'lOutExNr
        '
        Me.lOutExNr.AutoSize = True
        Me.lOutExNr.Location = New System.Drawing.Point(32, 138)
        Me.lOutExNr.Name = "lOutExNr"
        Me.lOutExNr.Size = New System.Drawing.Size(88, 13)
        Me.lOutExNr.TabIndex = 10
        Me.lOutExNr.Text = "&External Number:"
        '
        'lOutInNr
        '
        Me.lOutInNr.AutoSize = True
        Me.lOutInNr.Location = New System.Drawing.Point(32, 115)
        Me.lOutInNr.Name = "lOutInNr"
        Me.lOutInNr.Size = New System.Drawing.Size(85, 13)
        Me.lOutInNr.TabIndex = 9
        Me.lOutInNr.Text = "&Internal Number:"
        '
        'cbInSearch
        '
        Me.cbInSearch.FormattingEnabled = True
        Me.cbInSearch.Items.AddRange(New Object() {"Address", "CalledID", "CalledIDName", "CallerID*", "PhoneNo"})
        Me.cbInSearch.Location = New System.Drawing.Point(122, 70)
        Me.cbInSearch.Name = "cbInSearch"
        Me.cbInSearch.Size = New System.Drawing.Size(93, 21)
        Me.cbInSearch.Sorted = True
        Me.cbInSearch.TabIndex = 8
        Me.cbInSearch.Text = "CallerID*"
        '
        'cbInExNr
        '
        Me.cbInExNr.FormattingEnabled = True
        Me.cbInExNr.Items.AddRange(New Object() {"Address", "CalledID", "CalledIDName", "CallerID", "PhoneNo*"})
        Me.cbInExNr.Location = New System.Drawing.Point(122, 47)
        Me.cbInExNr.Name = "cbInExNr"
        Me.cbInExNr.Size = New System.Drawing.Size(93, 21)
        Me.cbInExNr.TabIndex = 7
        Me.cbInExNr.Text = "PhoneNo*"
        '
        'cbInInNr
        '
        Me.cbInInNr.FormattingEnabled = True
        Me.cbInInNr.Items.AddRange(New Object() {"Address*", "CalledID", "CalledIDName", "CallerID", "PhoneNo"})
        Me.cbInInNr.Location = New System.Drawing.Point(122, 24)
        Me.cbInInNr.Name = "cbInInNr"
        Me.cbInInNr.Size = New System.Drawing.Size(93, 21)
        Me.cbInInNr.Sorted = True
        Me.cbInInNr.TabIndex = 5
        Me.cbInInNr.Text = "Address*"
        '
        'lOutnbound
        '
        Me.lOutnbound.AutoSize = True
        Me.lOutnbound.Location = New System.Drawing.Point(18, 93)
        Me.lOutnbound.Name = "lOutnbound"
        Me.lOutnbound.Size = New System.Drawing.Size(60, 13)
        Me.lOutnbound.TabIndex = 4
        Me.lOutnbound.Text = "Outnbound"
        '
        'lInSearch
        '
        Me.lInSearch.AutoSize = True
        Me.lInSearch.Location = New System.Drawing.Point(32, 73)
        Me.lInSearch.Name = "lInSearch"
        Me.lInSearch.Size = New System.Drawing.Size(44, 13)
        Me.lInSearch.TabIndex = 3
        Me.lInSearch.Text = "&Search:"
        '
        'lInExNr
        '
        Me.lInExNr.AutoSize = True
        Me.lInExNr.Location = New System.Drawing.Point(32, 50)
        Me.lInExNr.Name = "lInExNr"
        Me.lInExNr.Size = New System.Drawing.Size(88, 13)
        Me.lInExNr.TabIndex = 2
        Me.lInExNr.Text = "&External Number:"
        '
        'lInInNr
        '
        Me.lInInNr.AutoSize = True
        Me.lInInNr.Location = New System.Drawing.Point(32, 27)
        Me.lInInNr.Name = "lInInNr"
        Me.lInInNr.Size = New System.Drawing.Size(85, 13)
        Me.lInInNr.TabIndex = 1
        Me.lInInNr.Text = "&Internal Number:"
        '
        'lInbound
        '
        Me.lInbound.AutoSize = True
        Me.lInbound.Location = New System.Drawing.Point(18, 5)
        Me.lInbound.Name = "lInbound"
        Me.lInbound.Size = New System.Drawing.Size(46, 13)
        Me.lInbound.TabIndex = 0
        Me.lInbound.Text = "Inbound"
        '
        'rbMapCustom
        '
        Me.rbMapCustom.AutoSize = True
        Me.rbMapCustom.Location = New System.Drawing.Point(10, 46)
        Me.rbMapCustom.Name = "rbMapCustom"
        Me.rbMapCustom.Size = New System.Drawing.Size(230, 17)
        Me.rbMapCustom.TabIndex = 9
        Me.rbMapCustom.Text = "Use &custom mappings (*=Default mappings)"
        Me.rbMapCustom.UseVisualStyleBackColor = True
        '
        'rbMapDefault
        '
        Me.rbMapDefault.AutoSize = True
        Me.rbMapDefault.Checked = True
        Me.rbMapDefault.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rbMapDefault.Location = New System.Drawing.Point(10, 6)
        Me.rbMapDefault.Name = "rbMapDefault"
        Me.rbMapDefault.Size = New System.Drawing.Size(127, 17)
        Me.rbMapDefault.TabIndex = 0
        Me.rbMapDefault.TabStop = True
        Me.rbMapDefault.Text = "Use &default mappings"
        Me.rbMapDefault.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(6, 36)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(378, 2)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "_"
        '
        'tpIncoming
        '
        Me.tpIncoming.Controls.Add(Me.Delete_Button)
        Me.tpIncoming.Controls.Add(Me.Edit_Button)
        Me.tpIncoming.Controls.Add(Me.New_Button)
        Me.tpIncoming.Controls.Add(Me.lvDescriptIncoming)
        Me.tpIncoming.Controls.Add(Me.lDescribeList)
        Me.tpIncoming.Controls.Add(Me.cbRestoreIncoming)
        Me.tpIncoming.Controls.Add(Me.cbKeepUntaken)
        Me.tpIncoming.Controls.Add(Me.cbNotifiIncoming)
        Me.tpIncoming.Location = New System.Drawing.Point(4, 22)
        Me.tpIncoming.Name = "tpIncoming"
        Me.tpIncoming.Padding = New System.Windows.Forms.Padding(3)
        Me.tpIncoming.Size = New System.Drawing.Size(401, 258)
        Me.tpIncoming.TabIndex = 3
        Me.tpIncoming.Text = "Incoming Calls"
        Me.tpIncoming.UseVisualStyleBackColor = True
        '
        'Delete_Button
        '
        Me.Delete_Button.Location = New System.Drawing.Point(310, 220)
        Me.Delete_Button.Name = "Delete_Button"
        Me.Delete_Button.Size = New System.Drawing.Size(82, 23)
        Me.Delete_Button.TabIndex = 7
        Me.Delete_Button.Text = "&Delete"
        Me.Delete_Button.UseVisualStyleBackColor = True
        '
        'Edit_Button
        '
        Me.Edit_Button.Location = New System.Drawing.Point(310, 191)
        Me.Edit_Button.Name = "Edit_Button"
        Me.Edit_Button.Size = New System.Drawing.Size(82, 23)
        Me.Edit_Button.TabIndex = 6
        Me.Edit_Button.Text = "&Edit..."
        Me.Edit_Button.UseVisualStyleBackColor = True
        '
        'New_Button
        '
        Me.New_Button.Location = New System.Drawing.Point(310, 162)
        Me.New_Button.Name = "New_Button"
        Me.New_Button.Size = New System.Drawing.Size(82, 23)
        Me.New_Button.TabIndex = 5
        Me.New_Button.Text = "&New..."
        Me.New_Button.UseVisualStyleBackColor = True
        '
        'lvDescriptIncoming
        '
        Me.lvDescriptIncoming.CheckBoxes = True
        Me.lvDescriptIncoming.FullRowSelect = True
        Me.lvDescriptIncoming.Location = New System.Drawing.Point(10, 105)
        Me.lvDescriptIncoming.Name = "lvDescriptIncoming"
        Me.lvDescriptIncoming.Size = New System.Drawing.Size(288, 138)
        Me.lvDescriptIncoming.TabIndex = 4
        Me.lvDescriptIncoming.UseCompatibleStateImageBehavior = False
        Me.lvDescriptIncoming.View = System.Windows.Forms.View.Details
        '
        'lDescribeList
        '
        Me.lDescribeList.AutoSize = True
        Me.lDescribeList.Location = New System.Drawing.Point(7, 85)
        Me.lDescribeList.Name = "lDescribeList"
        Me.lDescribeList.Size = New System.Drawing.Size(152, 13)
        Me.lDescribeList.TabIndex = 3
        Me.lDescribeList.Text = "Description for Numbers &Called"
        '
        'cbRestoreIncoming
        '
        Me.cbRestoreIncoming.AutoSize = True
        Me.cbRestoreIncoming.Location = New System.Drawing.Point(10, 61)
        Me.cbRestoreIncoming.Name = "cbRestoreIncoming"
        Me.cbRestoreIncoming.Size = New System.Drawing.Size(190, 17)
        Me.cbRestoreIncoming.TabIndex = 2
        Me.cbRestoreIncoming.Text = "&Restore Window on incoming Calls"
        Me.cbRestoreIncoming.UseVisualStyleBackColor = True
        '
        'cbKeepUntaken
        '
        Me.cbKeepUntaken.AutoSize = True
        Me.cbKeepUntaken.Location = New System.Drawing.Point(10, 38)
        Me.cbKeepUntaken.Name = "cbKeepUntaken"
        Me.cbKeepUntaken.Size = New System.Drawing.Size(158, 17)
        Me.cbKeepUntaken.TabIndex = 1
        Me.cbKeepUntaken.Text = "Keep a &List of untaken Calls"
        Me.cbKeepUntaken.UseVisualStyleBackColor = True
        '
        'cbNotifiIncoming
        '
        Me.cbNotifiIncoming.AutoSize = True
        Me.cbNotifiIncoming.Location = New System.Drawing.Point(10, 15)
        Me.cbNotifiIncoming.Name = "cbNotifiIncoming"
        Me.cbNotifiIncoming.Size = New System.Drawing.Size(164, 17)
        Me.cbNotifiIncoming.TabIndex = 0
        Me.cbNotifiIncoming.Text = "Notification on &incoming Calls"
        Me.cbNotifiIncoming.UseVisualStyleBackColor = True
        '
        'tpDatabase
        '
        Me.tpDatabase.Controls.Add(Me.lbTablesSaving)
        Me.tpDatabase.Controls.Add(Me.tbUserDirectDial)
        Me.tpDatabase.Controls.Add(Me.lUserDirectDial)
        Me.tpDatabase.Controls.Add(Me.lTableSaving)
        Me.tpDatabase.Controls.Add(Me.dbTablesDelete_Button)
        Me.tpDatabase.Controls.Add(Me.dbTablesEdit_Button)
        Me.tpDatabase.Controls.Add(Me.dbTablesNew_Button)
        Me.tpDatabase.Controls.Add(Me.GroupBox4)
        Me.tpDatabase.Location = New System.Drawing.Point(4, 22)
        Me.tpDatabase.Name = "tpDatabase"
        Me.tpDatabase.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDatabase.Size = New System.Drawing.Size(401, 258)
        Me.tpDatabase.TabIndex = 4
        Me.tpDatabase.Text = "Database"
        Me.tpDatabase.UseVisualStyleBackColor = True
        '
        'lbTablesSaving
        '
        Me.lbTablesSaving.FormattingEnabled = True
        Me.lbTablesSaving.Location = New System.Drawing.Point(11, 34)
        Me.lbTablesSaving.Name = "lbTablesSaving"
        Me.lbTablesSaving.Size = New System.Drawing.Size(288, 173)
        Me.lbTablesSaving.Sorted = True
        Me.lbTablesSaving.TabIndex = 16
        '
        'tbUserDirectDial
        '
        Me.tbUserDirectDial.Location = New System.Drawing.Point(196, 225)
        Me.tbUserDirectDial.Name = "tbUserDirectDial"
        Me.tbUserDirectDial.Size = New System.Drawing.Size(195, 20)
        Me.tbUserDirectDial.TabIndex = 15
        Me.tbUserDirectDial.Text = "Durchwahl"
        '
        'lUserDirectDial
        '
        Me.lUserDirectDial.AutoSize = True
        Me.lUserDirectDial.Location = New System.Drawing.Point(8, 226)
        Me.lUserDirectDial.Name = "lUserDirectDial"
        Me.lUserDirectDial.Size = New System.Drawing.Size(121, 13)
        Me.lUserDirectDial.TabIndex = 14
        Me.lUserDirectDial.Text = "&User Defined Direct Dial"
        '
        'lTableSaving
        '
        Me.lTableSaving.AutoSize = True
        Me.lTableSaving.Location = New System.Drawing.Point(8, 14)
        Me.lTableSaving.Name = "lTableSaving"
        Me.lTableSaving.Size = New System.Drawing.Size(136, 13)
        Me.lTableSaving.TabIndex = 11
        Me.lTableSaving.Text = "&Tables for Saving Call Data"
        '
        'dbTablesDelete_Button
        '
        Me.dbTablesDelete_Button.Location = New System.Drawing.Point(308, 185)
        Me.dbTablesDelete_Button.Name = "dbTablesDelete_Button"
        Me.dbTablesDelete_Button.Size = New System.Drawing.Size(83, 23)
        Me.dbTablesDelete_Button.TabIndex = 10
        Me.dbTablesDelete_Button.Text = "&Delete"
        Me.dbTablesDelete_Button.UseVisualStyleBackColor = True
        '
        'dbTablesEdit_Button
        '
        Me.dbTablesEdit_Button.Location = New System.Drawing.Point(308, 156)
        Me.dbTablesEdit_Button.Name = "dbTablesEdit_Button"
        Me.dbTablesEdit_Button.Size = New System.Drawing.Size(83, 23)
        Me.dbTablesEdit_Button.TabIndex = 9
        Me.dbTablesEdit_Button.Text = "&Edit..."
        Me.dbTablesEdit_Button.UseVisualStyleBackColor = True
        '
        'dbTablesNew_Button
        '
        Me.dbTablesNew_Button.Location = New System.Drawing.Point(308, 127)
        Me.dbTablesNew_Button.Name = "dbTablesNew_Button"
        Me.dbTablesNew_Button.Size = New System.Drawing.Size(83, 23)
        Me.dbTablesNew_Button.TabIndex = 8
        Me.dbTablesNew_Button.Text = "&New..."
        Me.dbTablesNew_Button.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(11, 215)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(378, 2)
        Me.GroupBox4.TabIndex = 13
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "_"
        '
        'tpSearch
        '
        Me.tpSearch.Controls.Add(Me.SearchListDown_Button)
        Me.tpSearch.Controls.Add(Me.SearchListUp_Button)
        Me.tpSearch.Controls.Add(Me.lMove)
        Me.tpSearch.Controls.Add(Me.SearchDelete_Button)
        Me.tpSearch.Controls.Add(Me.SearchEdit_Button)
        Me.tpSearch.Controls.Add(Me.SearchNew_Button)
        Me.tpSearch.Controls.Add(Me.lvSearch)
        Me.tpSearch.Controls.Add(Me.lSearchKey)
        Me.tpSearch.Controls.Add(Me.GroupBox5)
        Me.tpSearch.Location = New System.Drawing.Point(4, 22)
        Me.tpSearch.Name = "tpSearch"
        Me.tpSearch.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSearch.Size = New System.Drawing.Size(401, 258)
        Me.tpSearch.TabIndex = 5
        Me.tpSearch.Text = "Search"
        Me.tpSearch.UseVisualStyleBackColor = True
        '
        'SearchListDown_Button
        '
        Me.SearchListDown_Button.Image = CType(resources.GetObject("SearchListDown_Button.Image"), System.Drawing.Image)
        Me.SearchListDown_Button.Location = New System.Drawing.Point(308, 91)
        Me.SearchListDown_Button.Name = "SearchListDown_Button"
        Me.SearchListDown_Button.Size = New System.Drawing.Size(83, 23)
        Me.SearchListDown_Button.TabIndex = 17
        Me.SearchListDown_Button.Text = "v"
        Me.SearchListDown_Button.UseVisualStyleBackColor = True
        '
        'SearchListUp_Button
        '
        Me.SearchListUp_Button.Image = CType(resources.GetObject("SearchListUp_Button.Image"), System.Drawing.Image)
        Me.SearchListUp_Button.Location = New System.Drawing.Point(308, 62)
        Me.SearchListUp_Button.Name = "SearchListUp_Button"
        Me.SearchListUp_Button.Size = New System.Drawing.Size(83, 23)
        Me.SearchListUp_Button.TabIndex = 16
        Me.SearchListUp_Button.UseVisualStyleBackColor = True
        '
        'lMove
        '
        Me.lMove.AutoSize = True
        Me.lMove.Location = New System.Drawing.Point(329, 35)
        Me.lMove.Name = "lMove"
        Me.lMove.Size = New System.Drawing.Size(34, 13)
        Me.lMove.TabIndex = 15
        Me.lMove.Text = "Move"
        '
        'SearchDelete_Button
        '
        Me.SearchDelete_Button.Location = New System.Drawing.Point(308, 222)
        Me.SearchDelete_Button.Name = "SearchDelete_Button"
        Me.SearchDelete_Button.Size = New System.Drawing.Size(83, 23)
        Me.SearchDelete_Button.TabIndex = 13
        Me.SearchDelete_Button.Text = "&Delete"
        Me.SearchDelete_Button.UseVisualStyleBackColor = True
        '
        'SearchEdit_Button
        '
        Me.SearchEdit_Button.Location = New System.Drawing.Point(308, 193)
        Me.SearchEdit_Button.Name = "SearchEdit_Button"
        Me.SearchEdit_Button.Size = New System.Drawing.Size(83, 23)
        Me.SearchEdit_Button.TabIndex = 12
        Me.SearchEdit_Button.Text = "&Edit..."
        Me.SearchEdit_Button.UseVisualStyleBackColor = True
        '
        'SearchNew_Button
        '
        Me.SearchNew_Button.Location = New System.Drawing.Point(308, 164)
        Me.SearchNew_Button.Name = "SearchNew_Button"
        Me.SearchNew_Button.Size = New System.Drawing.Size(83, 23)
        Me.SearchNew_Button.TabIndex = 11
        Me.SearchNew_Button.Text = "&New..."
        Me.SearchNew_Button.UseVisualStyleBackColor = True
        '
        'lvSearch
        '
        Me.lvSearch.FullRowSelect = True
        Me.lvSearch.Location = New System.Drawing.Point(11, 35)
        Me.lvSearch.MultiSelect = False
        Me.lvSearch.Name = "lvSearch"
        Me.lvSearch.Size = New System.Drawing.Size(285, 210)
        Me.lvSearch.TabIndex = 1
        Me.lvSearch.UseCompatibleStateImageBehavior = False
        Me.lvSearch.View = System.Windows.Forms.View.Details
        '
        'lSearchKey
        '
        Me.lSearchKey.AutoSize = True
        Me.lSearchKey.Location = New System.Drawing.Point(8, 14)
        Me.lSearchKey.Name = "lSearchKey"
        Me.lSearchKey.Size = New System.Drawing.Size(62, 13)
        Me.lSearchKey.TabIndex = 0
        Me.lSearchKey.Text = "&Search Key"
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(308, 154)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(84, 2)
        Me.GroupBox5.TabIndex = 14
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "_"
        '
        'tpHotKeys
        '
        Me.tpHotKeys.Controls.Add(Me.gbDescript)
        Me.tpHotKeys.Location = New System.Drawing.Point(4, 22)
        Me.tpHotKeys.Name = "tpHotKeys"
        Me.tpHotKeys.Size = New System.Drawing.Size(401, 258)
        Me.tpHotKeys.TabIndex = 6
        Me.tpHotKeys.Text = "Hot Keys"
        Me.tpHotKeys.UseVisualStyleBackColor = True
        '
        'gbDescript
        '
        Me.gbDescript.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDescript.Controls.Add(Me.btnResetHotKeys)
        Me.gbDescript.Controls.Add(Me.chkUseHotKeys)
        Me.gbDescript.Controls.Add(Me.TableLayoutPanel4)
        Me.gbDescript.Location = New System.Drawing.Point(12, 13)
        Me.gbDescript.Name = "gbDescript"
        Me.gbDescript.Size = New System.Drawing.Size(376, 230)
        Me.gbDescript.TabIndex = 0
        Me.gbDescript.TabStop = False
        Me.gbDescript.Text = "HotKey settings"
        '
        'btnResetHotKeys
        '
        Me.btnResetHotKeys.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnResetHotKeys.Location = New System.Drawing.Point(246, 189)
        Me.btnResetHotKeys.Name = "btnResetHotKeys"
        Me.btnResetHotKeys.Size = New System.Drawing.Size(113, 23)
        Me.btnResetHotKeys.TabIndex = 11
        Me.btnResetHotKeys.Text = "Use Default"
        Me.btnResetHotKeys.UseVisualStyleBackColor = True
        '
        'chkUseHotKeys
        '
        Me.chkUseHotKeys.AutoSize = True
        Me.chkUseHotKeys.Location = New System.Drawing.Point(16, 21)
        Me.chkUseHotKeys.Name = "chkUseHotKeys"
        Me.chkUseHotKeys.Size = New System.Drawing.Size(97, 17)
        Me.chkUseHotKeys.TabIndex = 1
        Me.chkUseHotKeys.Text = "Enable HotKey"
        Me.chkUseHotKeys.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.09695!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.90305!))
        Me.TableLayoutPanel4.Controls.Add(Me.cbFocus, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.cbAnswer, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.cbDrop, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.lFocus, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.lAnswer, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lDrop, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.lCall, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.cbCall, 1, 0)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 60)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 5
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(361, 123)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'cbFocus
        '
        Me.cbFocus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFocus.FormattingEnabled = True
        Me.cbFocus.Location = New System.Drawing.Point(237, 75)
        Me.cbFocus.Name = "cbFocus"
        Me.cbFocus.Size = New System.Drawing.Size(113, 21)
        Me.cbFocus.TabIndex = 9
        '
        'cbAnswer
        '
        Me.cbAnswer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAnswer.FormattingEnabled = True
        Me.cbAnswer.Location = New System.Drawing.Point(237, 51)
        Me.cbAnswer.Name = "cbAnswer"
        Me.cbAnswer.Size = New System.Drawing.Size(113, 21)
        Me.cbAnswer.TabIndex = 8
        '
        'cbDrop
        '
        Me.cbDrop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDrop.FormattingEnabled = True
        Me.cbDrop.Location = New System.Drawing.Point(237, 27)
        Me.cbDrop.Name = "cbDrop"
        Me.cbDrop.Size = New System.Drawing.Size(113, 21)
        Me.cbDrop.TabIndex = 7
        '
        'lFocus
        '
        Me.lFocus.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lFocus.AutoSize = True
        Me.lFocus.Location = New System.Drawing.Point(3, 77)
        Me.lFocus.Name = "lFocus"
        Me.lFocus.Size = New System.Drawing.Size(116, 13)
        Me.lFocus.TabIndex = 6
        Me.lFocus.Text = "braraVio Phone on top"
        '
        'lAnswer
        '
        Me.lAnswer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lAnswer.AutoSize = True
        Me.lAnswer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lAnswer.Location = New System.Drawing.Point(3, 53)
        Me.lAnswer.Name = "lAnswer"
        Me.lAnswer.Size = New System.Drawing.Size(42, 13)
        Me.lAnswer.TabIndex = 4
        Me.lAnswer.Text = "Answer"
        '
        'lDrop
        '
        Me.lDrop.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lDrop.AutoSize = True
        Me.lDrop.Location = New System.Drawing.Point(3, 29)
        Me.lDrop.Name = "lDrop"
        Me.lDrop.Size = New System.Drawing.Size(30, 13)
        Me.lDrop.TabIndex = 2
        Me.lDrop.Text = "Drop"
        '
        'lCall
        '
        Me.lCall.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lCall.AutoSize = True
        Me.lCall.Location = New System.Drawing.Point(3, 5)
        Me.lCall.Name = "lCall"
        Me.lCall.Size = New System.Drawing.Size(134, 13)
        Me.lCall.TabIndex = 1
        Me.lCall.Text = "Dial marked phone number"
        '
        'cbCall
        '
        Me.cbCall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCall.FormattingEnabled = True
        Me.cbCall.Location = New System.Drawing.Point(237, 3)
        Me.cbCall.Name = "cbCall"
        Me.cbCall.Size = New System.Drawing.Size(113, 21)
        Me.cbCall.TabIndex = 0
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(421, 329)
        Me.Controls.Add(Me.OptionTabControl)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmOptions"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tpUser.ResumeLayout(False)
        Me.tpUser.PerformLayout()
        Me.OptionTabControl.ResumeLayout(False)
        Me.tpTapi.ResumeLayout(False)
        Me.tpTapi.PerformLayout()
        Me.tpPhone.ResumeLayout(False)
        Me.tpPhone.PerformLayout()
        Me.pMapCustom.ResumeLayout(False)
        Me.pMapCustom.PerformLayout()
        Me.pConvert.ResumeLayout(False)
        Me.pConvert.PerformLayout()
        Me.tpIncoming.ResumeLayout(False)
        Me.tpIncoming.PerformLayout()
        Me.tpDatabase.ResumeLayout(False)
        Me.tpDatabase.PerformLayout()
        Me.tpSearch.ResumeLayout(False)
        Me.tpSearch.PerformLayout()
        Me.tpHotKeys.ResumeLayout(False)
        Me.gbDescript.ResumeLayout(False)
        Me.gbDescript.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Help_Button As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tpUser As System.Windows.Forms.TabPage
    Friend WithEvents OptionTabControl As System.Windows.Forms.TabControl
    Friend WithEvents tpTapi As System.Windows.Forms.TabPage
    Friend WithEvents tpPhone As System.Windows.Forms.TabPage
    Friend WithEvents tpIncoming As System.Windows.Forms.TabPage
    Friend WithEvents tpDatabase As System.Windows.Forms.TabPage
    Friend WithEvents tpSearch As System.Windows.Forms.TabPage
    Friend WithEvents lLimit As System.Windows.Forms.Label
    Friend WithEvents tbLimit As System.Windows.Forms.TextBox
    Friend WithEvents cbLimit As System.Windows.Forms.CheckBox
    Friend WithEvents line As System.Windows.Forms.GroupBox
    Friend WithEvents cbUserDelete As System.Windows.Forms.CheckBox
    Friend WithEvents lbTable As System.Windows.Forms.ListBox
    Friend WithEvents lUserDefined As System.Windows.Forms.Label
    Friend WithEvents Perform_Button As System.Windows.Forms.Button
    Friend WithEvents cbAddress As System.Windows.Forms.ComboBox
    Friend WithEvents lAddress As System.Windows.Forms.Label
    Friend WithEvents Configure_Button As System.Windows.Forms.Button
    Friend WithEvents cbLines As System.Windows.Forms.ComboBox
    Friend WithEvents lLine As System.Windows.Forms.Label
    Friend WithEvents cbDispplayIncoming As System.Windows.Forms.CheckBox
    Friend WithEvents tbLengthInternal As System.Windows.Forms.TextBox
    Friend WithEvents lLengthInternal As System.Windows.Forms.Label
    Friend WithEvents cbPBX As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbSaveUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbSaveMachine As System.Windows.Forms.RadioButton
    Friend WithEvents lSave As System.Windows.Forms.Label
    Friend WithEvents Settings_Button1 As System.Windows.Forms.Button
    Friend WithEvents rbMapCustom As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbMapDefault As System.Windows.Forms.RadioButton
    Friend WithEvents pMapCustom As System.Windows.Forms.Panel
    Friend WithEvents lInSearch As System.Windows.Forms.Label
    Friend WithEvents lInExNr As System.Windows.Forms.Label
    Friend WithEvents lInInNr As System.Windows.Forms.Label
    Friend WithEvents lInbound As System.Windows.Forms.Label
    Friend WithEvents cbInInNr As System.Windows.Forms.ComboBox
    Friend WithEvents lOutnbound As System.Windows.Forms.Label
    Friend WithEvents cbInSearch As System.Windows.Forms.ComboBox
    Friend WithEvents cbInExNr As System.Windows.Forms.ComboBox
    Friend WithEvents pConvert As System.Windows.Forms.Panel
    Friend WithEvents cbOutSearch As System.Windows.Forms.ComboBox
    Friend WithEvents cbOutExNr As System.Windows.Forms.ComboBox
    Friend WithEvents cbOutInNr As System.Windows.Forms.ComboBox
    Friend WithEvents lOutSearch As System.Windows.Forms.Label
    Friend WithEvents lOutExNr As System.Windows.Forms.Label
    Friend WithEvents lOutInNr As System.Windows.Forms.Label
    Friend WithEvents cbInConInNr As System.Windows.Forms.ComboBox
    Friend WithEvents lConvIn As System.Windows.Forms.Label
    Friend WithEvents cbOutConvSearch As System.Windows.Forms.ComboBox
    Friend WithEvents cbOutConvExNr As System.Windows.Forms.ComboBox
    Friend WithEvents lConvOut As System.Windows.Forms.Label
    Friend WithEvents cbOutConInNr As System.Windows.Forms.ComboBox
    Friend WithEvents cbInConSearch As System.Windows.Forms.ComboBox
    Friend WithEvents cbInConExNr As System.Windows.Forms.ComboBox
    Friend WithEvents Delete_Button As System.Windows.Forms.Button
    Friend WithEvents Edit_Button As System.Windows.Forms.Button
    Friend WithEvents New_Button As System.Windows.Forms.Button
    Friend WithEvents lvDescriptIncoming As System.Windows.Forms.ListView
    Friend WithEvents lDescribeList As System.Windows.Forms.Label
    Friend WithEvents cbRestoreIncoming As System.Windows.Forms.CheckBox
    Friend WithEvents cbKeepUntaken As System.Windows.Forms.CheckBox
    Friend WithEvents cbNotifiIncoming As System.Windows.Forms.CheckBox
    Friend WithEvents tbUserDirectDial As System.Windows.Forms.TextBox
    Friend WithEvents lUserDirectDial As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lTableSaving As System.Windows.Forms.Label
    Friend WithEvents dbTablesDelete_Button As System.Windows.Forms.Button
    Friend WithEvents dbTablesEdit_Button As System.Windows.Forms.Button
    Friend WithEvents dbTablesNew_Button As System.Windows.Forms.Button
    Friend WithEvents lbTablesSaving As System.Windows.Forms.ListBox
    Friend WithEvents SearchListDown_Button As System.Windows.Forms.Button
    Friend WithEvents SearchListUp_Button As System.Windows.Forms.Button
    Friend WithEvents lMove As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents SearchDelete_Button As System.Windows.Forms.Button
    Friend WithEvents SearchEdit_Button As System.Windows.Forms.Button
    Friend WithEvents SearchNew_Button As System.Windows.Forms.Button
    Friend WithEvents lvSearch As System.Windows.Forms.ListView
    Friend WithEvents lSearchKey As System.Windows.Forms.Label
    Friend WithEvents tpHotKeys As System.Windows.Forms.TabPage
    Friend WithEvents gbDescript As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbFocus As System.Windows.Forms.ComboBox
    Friend WithEvents cbAnswer As System.Windows.Forms.ComboBox
    Friend WithEvents cbDrop As System.Windows.Forms.ComboBox
    Friend WithEvents lFocus As System.Windows.Forms.Label
    Friend WithEvents lAnswer As System.Windows.Forms.Label
    Friend WithEvents lDrop As System.Windows.Forms.Label
    Friend WithEvents cbCall As System.Windows.Forms.ComboBox
    Friend WithEvents lCall As System.Windows.Forms.Label
    Friend WithEvents chkUseHotKeys As System.Windows.Forms.CheckBox
    Friend WithEvents btnResetHotKeys As System.Windows.Forms.Button
#End Region
End Class
