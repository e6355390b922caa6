<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmTest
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
        Me.components = New System.ComponentModel.Container
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Button8 = New System.Windows.Forms.Button
        Me.tbPhoneIn = New System.Windows.Forms.ComboBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.btnGet = New System.Windows.Forms.Button
        Me.tbPhoneOut = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tbSearchFor = New System.Windows.Forms.ComboBox
        Me.tbSearchIn = New System.Windows.Forms.TextBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Button9 = New System.Windows.Forms.Button
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.btnTMCConfig = New System.Windows.Forms.Button
        Me.btnTMCShowInternal = New System.Windows.Forms.Button
        Me.btnTMCAddNote = New System.Windows.Forms.Button
        Me.btnTMCSaveCall = New System.Windows.Forms.Button
        Me.tbTMCMakeCall = New System.Windows.Forms.TextBox
        Me.btnTMCMakeCall = New System.Windows.Forms.Button
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtInterval = New System.Windows.Forms.TextBox
        Me.btnStopMakeCalls = New System.Windows.Forms.Button
        Me.txtCallsNum = New System.Windows.Forms.TextBox
        Me.btnMakeCalls = New System.Windows.Forms.Button
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.btnReadReg = New System.Windows.Forms.Button
        Me.btnRegWrite = New System.Windows.Forms.Button
        Me.cobRegWrite = New System.Windows.Forms.ComboBox
        Me.tbRegRead = New System.Windows.Forms.TextBox
        Me.cbTestCTIClient = New System.Windows.Forms.CheckBox
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.cbTestCTIClientExchange = New System.Windows.Forms.CheckBox
        Me.btnWriteRegEx = New System.Windows.Forms.Button
        Me.cbWriteParam = New System.Windows.Forms.ComboBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(6, 290)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(377, 185)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Test Configuration classes"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(11, 142)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 6
        Me.Button4.Text = "Read"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(11, 102)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "Save"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(11, 60)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Read"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(198, 60)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(151, 20)
        Me.TextBox3.TabIndex = 3
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(198, 20)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(151, 20)
        Me.TextBox2.TabIndex = 2
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(92, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(11, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Tag = ""
        Me.Button1.Text = "Add"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button8)
        Me.GroupBox2.Controls.Add(Me.tbPhoneIn)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.btnGet)
        Me.GroupBox2.Controls.Add(Me.tbPhoneOut)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(377, 166)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Test GetPhoneNum"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(11, 102)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(359, 22)
        Me.Button8.TabIndex = 6
        Me.Button8.Text = "Convert from combo above to Complete Number"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'tbPhoneIn
        '
        Me.tbPhoneIn.FormattingEnabled = True
        Me.tbPhoneIn.Items.AddRange(New Object() {"1715550100", "01715550100", "00491715550100", "", "1715550100", "0 (171) 5550100", "+49 (171) 5550100", "", "5550190", "03055 50190", "0049305550190", "", "5550190", "0 (30) 55 50190", "+49 (30) 5550190", "", "607555201", "0607555201", "0048607555201", "", "607555201", "0 (607) 555201", "+48 (607) 555201", "", "5550320", "0325550320", "0048325550320", "", "5550320", "0 (32) 5550320", "+48 (32) 5550320", "", "03", "103", "55503003", "607555201", "0325553003", "0221234567", "0048325553003", "0048221234567", "00493055501927", "", "erte- 03 ertewr", "wertewr- 103 ertwert", "werte- 55503003 ewtrwert", "erter - 607555201 ertwert", "wer -e 0325553003 ertewrt", "retert - 0221234567 ertewrt", "werte - 0048325553003 ertewrt", "ertewr - 0048221234567 ertert", "ertewr - 00493055501927 er--erter", "", "1111111asdfas1111111111111sadfsad1111111111111111", "", "0048(0)325553003", "0048(0)221234567", "0049(0)3055501927", "", "00++483+ + 25553003+", "0048-221-23-45-67---", "00000490003055501927", "", "pusty string"})
        Me.tbPhoneIn.Location = New System.Drawing.Point(11, 19)
        Me.tbPhoneIn.Name = "tbPhoneIn"
        Me.tbPhoneIn.Size = New System.Drawing.Size(359, 21)
        Me.tbPhoneIn.TabIndex = 5
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(11, 74)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(359, 22)
        Me.Button5.TabIndex = 3
        Me.Button5.Text = "Convert from combo above to outgoing format"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'btnGet
        '
        Me.btnGet.Location = New System.Drawing.Point(11, 46)
        Me.btnGet.Name = "btnGet"
        Me.btnGet.Size = New System.Drawing.Size(360, 23)
        Me.btnGet.TabIndex = 2
        Me.btnGet.Text = "Convert from combo above to incoming format"
        Me.btnGet.UseVisualStyleBackColor = True
        '
        'tbPhoneOut
        '
        Me.tbPhoneOut.Location = New System.Drawing.Point(11, 130)
        Me.tbPhoneOut.Name = "tbPhoneOut"
        Me.tbPhoneOut.Size = New System.Drawing.Size(360, 20)
        Me.tbPhoneOut.TabIndex = 1
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.tbSearchFor)
        Me.GroupBox3.Controls.Add(Me.tbSearchIn)
        Me.GroupBox3.Controls.Add(Me.btnSearch)
        Me.GroupBox3.Location = New System.Drawing.Point(395, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(248, 83)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Test Database"
        '
        'tbSearchFor
        '
        Me.tbSearchFor.FormattingEnabled = True
        Me.tbSearchFor.Items.AddRange(New Object() {"1715550100", "01715550100", "00491715550100", "", "1715550100", "0 (171) 5550100", "+49 (171) 5550100", "", "5550190", "03055 50190", "0049305550190", "", "5550190", "0 (30) 55 50190", "+49 (30) 5550190", "", "607555201", "0607555201", "0048607555201", "", "607555201", "0 (607) 555201", "+48 (607) 555201", "", "5550320", "0325550320", "0048325550320", "", "5550320", "0 (32) 5550320", "+48 (32) 5550320", ""})
        Me.tbSearchFor.Location = New System.Drawing.Point(93, 22)
        Me.tbSearchFor.Name = "tbSearchFor"
        Me.tbSearchFor.Size = New System.Drawing.Size(144, 21)
        Me.tbSearchFor.TabIndex = 3
        '
        'tbSearchIn
        '
        Me.tbSearchIn.Location = New System.Drawing.Point(7, 48)
        Me.tbSearchIn.Name = "tbSearchIn"
        Me.tbSearchIn.Size = New System.Drawing.Size(231, 20)
        Me.tbSearchIn.TabIndex = 2
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(7, 20)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 0
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button9)
        Me.GroupBox4.Location = New System.Drawing.Point(395, 102)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(248, 60)
        Me.GroupBox4.TabIndex = 13
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Test memory"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(6, 19)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 23)
        Me.Button9.TabIndex = 13
        Me.Button9.Text = "GC.Collect()"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.Button11)
        Me.GroupBox5.Controls.Add(Me.Button10)
        Me.GroupBox5.Controls.Add(Me.btnTMCConfig)
        Me.GroupBox5.Controls.Add(Me.btnTMCShowInternal)
        Me.GroupBox5.Controls.Add(Me.btnTMCAddNote)
        Me.GroupBox5.Controls.Add(Me.btnTMCSaveCall)
        Me.GroupBox5.Controls.Add(Me.tbTMCMakeCall)
        Me.GroupBox5.Controls.Add(Me.btnTMCMakeCall)
        Me.GroupBox5.Location = New System.Drawing.Point(395, 184)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(248, 195)
        Me.GroupBox5.TabIndex = 14
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Test SymeMex"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(174, 83)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Label5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(173, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Label4"
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(94, 78)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(73, 22)
        Me.Button11.TabIndex = 7
        Me.Button11.Text = "AreaCod"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(94, 50)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(73, 22)
        Me.Button10.TabIndex = 6
        Me.Button10.Text = "CountryCod"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'btnTMCConfig
        '
        Me.btnTMCConfig.Location = New System.Drawing.Point(7, 140)
        Me.btnTMCConfig.Name = "btnTMCConfig"
        Me.btnTMCConfig.Size = New System.Drawing.Size(75, 23)
        Me.btnTMCConfig.TabIndex = 5
        Me.btnTMCConfig.Text = "Config"
        Me.btnTMCConfig.UseVisualStyleBackColor = True
        '
        'btnTMCShowInternal
        '
        Me.btnTMCShowInternal.Location = New System.Drawing.Point(7, 110)
        Me.btnTMCShowInternal.Name = "btnTMCShowInternal"
        Me.btnTMCShowInternal.Size = New System.Drawing.Size(75, 23)
        Me.btnTMCShowInternal.TabIndex = 4
        Me.btnTMCShowInternal.Text = "ShowInternal"
        Me.btnTMCShowInternal.UseVisualStyleBackColor = True
        '
        'btnTMCAddNote
        '
        Me.btnTMCAddNote.Location = New System.Drawing.Point(7, 80)
        Me.btnTMCAddNote.Name = "btnTMCAddNote"
        Me.btnTMCAddNote.Size = New System.Drawing.Size(75, 23)
        Me.btnTMCAddNote.TabIndex = 3
        Me.btnTMCAddNote.Text = "AddNote"
        Me.btnTMCAddNote.UseVisualStyleBackColor = True
        '
        'btnTMCSaveCall
        '
        Me.btnTMCSaveCall.Location = New System.Drawing.Point(7, 50)
        Me.btnTMCSaveCall.Name = "btnTMCSaveCall"
        Me.btnTMCSaveCall.Size = New System.Drawing.Size(75, 23)
        Me.btnTMCSaveCall.TabIndex = 2
        Me.btnTMCSaveCall.Text = "Save Call"
        Me.btnTMCSaveCall.UseVisualStyleBackColor = True
        '
        'tbTMCMakeCall
        '
        Me.tbTMCMakeCall.Location = New System.Drawing.Point(93, 20)
        Me.tbTMCMakeCall.Name = "tbTMCMakeCall"
        Me.tbTMCMakeCall.Size = New System.Drawing.Size(144, 20)
        Me.tbTMCMakeCall.TabIndex = 1
        '
        'btnTMCMakeCall
        '
        Me.btnTMCMakeCall.Location = New System.Drawing.Point(7, 20)
        Me.btnTMCMakeCall.Name = "btnTMCMakeCall"
        Me.btnTMCMakeCall.Size = New System.Drawing.Size(75, 23)
        Me.btnTMCMakeCall.TabIndex = 0
        Me.btnTMCMakeCall.Text = "MakeCall"
        Me.btnTMCMakeCall.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Controls.Add(Me.Label2)
        Me.GroupBox6.Controls.Add(Me.Label1)
        Me.GroupBox6.Controls.Add(Me.txtInterval)
        Me.GroupBox6.Controls.Add(Me.btnStopMakeCalls)
        Me.GroupBox6.Controls.Add(Me.txtCallsNum)
        Me.GroupBox6.Controls.Add(Me.btnMakeCalls)
        Me.GroupBox6.Location = New System.Drawing.Point(6, 184)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(377, 100)
        Me.GroupBox6.TabIndex = 15
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Test protocol"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(195, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Interval"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(92, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Num"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(92, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Count"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(198, 34)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(100, 20)
        Me.txtInterval.TabIndex = 15
        Me.txtInterval.Text = "2000"
        '
        'btnStopMakeCalls
        '
        Me.btnStopMakeCalls.Location = New System.Drawing.Point(11, 63)
        Me.btnStopMakeCalls.Name = "btnStopMakeCalls"
        Me.btnStopMakeCalls.Size = New System.Drawing.Size(75, 23)
        Me.btnStopMakeCalls.TabIndex = 14
        Me.btnStopMakeCalls.Text = "Stop MC"
        Me.btnStopMakeCalls.UseVisualStyleBackColor = True
        '
        'txtCallsNum
        '
        Me.txtCallsNum.Location = New System.Drawing.Point(92, 34)
        Me.txtCallsNum.Name = "txtCallsNum"
        Me.txtCallsNum.Size = New System.Drawing.Size(100, 20)
        Me.txtCallsNum.TabIndex = 13
        '
        'btnMakeCalls
        '
        Me.btnMakeCalls.Location = New System.Drawing.Point(11, 34)
        Me.btnMakeCalls.Name = "btnMakeCalls"
        Me.btnMakeCalls.Size = New System.Drawing.Size(75, 23)
        Me.btnMakeCalls.TabIndex = 12
        Me.btnMakeCalls.Text = "Make calls"
        Me.btnMakeCalls.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Button7)
        Me.GroupBox7.Controls.Add(Me.Button6)
        Me.GroupBox7.Location = New System.Drawing.Point(395, 395)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(248, 80)
        Me.GroupBox7.TabIndex = 16
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Test SymeMex"
        '
        'Button7
        '
        Me.Button7.Enabled = False
        Me.Button7.Location = New System.Drawing.Point(29, 43)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(186, 24)
        Me.Button7.TabIndex = 6
        Me.Button7.Text = "Open database Dlg"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Enabled = False
        Me.Button6.Location = New System.Drawing.Point(29, 14)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(189, 23)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "Relations to Log file"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(6, 490)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(637, 173)
        Me.ListBox1.TabIndex = 17
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.btnReadReg)
        Me.GroupBox8.Controls.Add(Me.btnRegWrite)
        Me.GroupBox8.Controls.Add(Me.cobRegWrite)
        Me.GroupBox8.Controls.Add(Me.tbRegRead)
        Me.GroupBox8.Controls.Add(Me.cbTestCTIClient)
        Me.GroupBox8.Location = New System.Drawing.Point(662, 12)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(358, 124)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "ROMICO CTI provider"
        '
        'btnReadReg
        '
        Me.btnReadReg.Location = New System.Drawing.Point(262, 46)
        Me.btnReadReg.Name = "btnReadReg"
        Me.btnReadReg.Size = New System.Drawing.Size(75, 23)
        Me.btnReadReg.TabIndex = 4
        Me.btnReadReg.Text = "Read Reg"
        Me.btnReadReg.UseVisualStyleBackColor = True
        '
        'btnRegWrite
        '
        Me.btnRegWrite.Location = New System.Drawing.Point(262, 71)
        Me.btnRegWrite.Name = "btnRegWrite"
        Me.btnRegWrite.Size = New System.Drawing.Size(75, 23)
        Me.btnRegWrite.TabIndex = 3
        Me.btnRegWrite.Text = "Write Reg"
        Me.btnRegWrite.UseVisualStyleBackColor = True
        '
        'cobRegWrite
        '
        Me.cobRegWrite.FormattingEnabled = True
        Me.cobRegWrite.Items.AddRange(New Object() {"Connected 12", "RemovedCall 12", "IncomingCall 12"})
        Me.cobRegWrite.Location = New System.Drawing.Point(16, 74)
        Me.cobRegWrite.Name = "cobRegWrite"
        Me.cobRegWrite.Size = New System.Drawing.Size(239, 21)
        Me.cobRegWrite.TabIndex = 2
        '
        'tbRegRead
        '
        Me.tbRegRead.Location = New System.Drawing.Point(16, 46)
        Me.tbRegRead.Name = "tbRegRead"
        Me.tbRegRead.Size = New System.Drawing.Size(239, 20)
        Me.tbRegRead.TabIndex = 1
        '
        'cbTestCTIClient
        '
        Me.cbTestCTIClient.AutoSize = True
        Me.cbTestCTIClient.Location = New System.Drawing.Point(16, 22)
        Me.cbTestCTIClient.Name = "cbTestCTIClient"
        Me.cbTestCTIClient.Size = New System.Drawing.Size(145, 17)
        Me.cbTestCTIClient.TabIndex = 0
        Me.cbTestCTIClient.Text = "create/delete CTI  object"
        Me.cbTestCTIClient.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.cbTestCTIClientExchange)
        Me.GroupBox9.Controls.Add(Me.btnWriteRegEx)
        Me.GroupBox9.Controls.Add(Me.cbWriteParam)
        Me.GroupBox9.Location = New System.Drawing.Point(662, 143)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(358, 187)
        Me.GroupBox9.TabIndex = 19
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "CTI Client data exchange"
        '
        'cbTestCTIClientExchange
        '
        Me.cbTestCTIClientExchange.AutoSize = True
        Me.cbTestCTIClientExchange.Location = New System.Drawing.Point(16, 20)
        Me.cbTestCTIClientExchange.Name = "cbTestCTIClientExchange"
        Me.cbTestCTIClientExchange.Size = New System.Drawing.Size(145, 17)
        Me.cbTestCTIClientExchange.TabIndex = 2
        Me.cbTestCTIClientExchange.Text = "create/delete CTI  object"
        Me.cbTestCTIClientExchange.UseVisualStyleBackColor = True
        Me.cbTestCTIClientExchange.Visible = False
        '
        'btnWriteRegEx
        '
        Me.btnWriteRegEx.Location = New System.Drawing.Point(16, 86)
        Me.btnWriteRegEx.Name = "btnWriteRegEx"
        Me.btnWriteRegEx.Size = New System.Drawing.Size(75, 23)
        Me.btnWriteRegEx.TabIndex = 1
        Me.btnWriteRegEx.Text = "Write Reg"
        Me.btnWriteRegEx.UseVisualStyleBackColor = True
        '
        'cbWriteParam
        '
        Me.cbWriteParam.FormattingEnabled = True
        Me.cbWriteParam.Location = New System.Drawing.Point(16, 58)
        Me.cbWriteParam.Name = "cbWriteParam"
        Me.cbWriteParam.Size = New System.Drawing.Size(321, 21)
        Me.cbWriteParam.TabIndex = 0
        '
        'frmTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1032, 670)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "peldeVex Test dialog"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents tbPhoneOut As System.Windows.Forms.TextBox
    Friend WithEvents btnGet As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents tbSearchIn As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents tbPhoneIn As System.Windows.Forms.ComboBox
    Friend WithEvents tbSearchFor As System.Windows.Forms.ComboBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents btnStopMakeCalls As System.Windows.Forms.Button
    Friend WithEvents txtCallsNum As System.Windows.Forms.TextBox
    Friend WithEvents btnMakeCalls As System.Windows.Forms.Button
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents tbTMCMakeCall As System.Windows.Forms.TextBox
    Friend WithEvents btnTMCMakeCall As System.Windows.Forms.Button
    Friend WithEvents btnTMCSaveCall As System.Windows.Forms.Button
    Friend WithEvents btnTMCAddNote As System.Windows.Forms.Button
    Friend WithEvents btnTMCShowInternal As System.Windows.Forms.Button
    Friend WithEvents btnTMCConfig As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents cbTestCTIClient As System.Windows.Forms.CheckBox
    Friend WithEvents tbRegRead As System.Windows.Forms.TextBox
    Friend WithEvents cobRegWrite As System.Windows.Forms.ComboBox
    Friend WithEvents btnRegWrite As System.Windows.Forms.Button
    Friend WithEvents btnReadReg As System.Windows.Forms.Button
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents btnWriteRegEx As System.Windows.Forms.Button
    Friend WithEvents cbWriteParam As System.Windows.Forms.ComboBox
    Friend WithEvents cbTestCTIClientExchange As System.Windows.Forms.CheckBox

End Class
