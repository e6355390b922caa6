''' <summary>
''' A test form whose buttons drive application features by hand: parsing and completing phone
''' numbers, searching the database by name, placing single calls or a timed batch of calls, saving
''' and annotating records with fixed sample data, and exercising registry-based exchange with a CTI
''' client. Most handlers forward to the shared modMain.myApp object and show the result in text
''' boxes or labels. The batch-call buttons and Timer1_Tick share bCallFlag, nCounter and nMax,
''' which decide on each tick whether to place a call, hang one up or stop. Messages and registry
''' values that may arrive from other threads reach the controls through Invoke.
''' </summary>
Friend Class frmTest
    Inherits System.Windows.Forms.Form

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub

    ''' <summary>
    ''' Created with the form, so the Save and Read buttons work on the same configuration object.
    ''' </summary>
    Private oConfiguration As New clsConfiguration
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        oConfiguration.Save()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        oConfiguration.Read()
    End Sub

    Private Sub btnGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGet.Click
        tbPhoneOut.Text = GetPhoneNumFromTapiString(tbPhoneIn.Text)
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Searches with the text exactly as typed first; only an empty result triggers a second
        ' search with the number expanded by CompleteNumber.
        Dim SearchIn As String = modMain.myApp.oDatabase.SearchNameLoop(tbSearchFor.Text, True)
        If SearchIn = "" Then
            SearchIn = modMain.myApp.oDatabase.SearchNameLoop(modMain.myApp.CompleteNumber(tbSearchFor.Text), True)
        End If
        tbSearchIn.Text = SearchIn
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        tbPhoneOut.Text = GetNumber_TapiFromString(tbPhoneIn.Text)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        modMain.myApp.oDatabase.ListDbRelations()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        modMain.myApp.OpenDatabaseDlg("aaa", "bbb", "ccc")
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        tbPhoneOut.Text = modMain.myApp.CompleteNumber(tbPhoneIn.Text)
    End Sub

    Private Sub btnMakeCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        nCounter = 0
        ' CLng and CInt throw on text that is not a number, so the batch does not start with
        ' invalid input.
        nMax = CLng(txtCallsNum.Text)
        Timer1.Interval = CInt(txtInterval.Text)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' True after a call has been placed and before the next tick hangs it up.
    ''' </summary>
    Private bCallFlag As Boolean
    ''' <summary>
    ''' Counts the calls placed in the current batch; shown in Label1.
    ''' </summary>
    Private nCounter As Long
    ''' <summary>
    ''' The number of calls requested for the batch; set to 0 when the batch ends.
    ''' </summary>
    Private nMax As Long
    ''' <summary>
    ''' Each call takes two ticks: one places the call and the next hangs it up, unless mSymeMex is
    ''' set. With nMax 3 and interval 2000, the calls finish after about 12 s, and one more tick
    ''' stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The OrElse bCallFlag part keeps the timer running one more tick after the last call, so
        ' that call is still hung up.
        If nCounter < nMax OrElse bCallFlag Then
            If bCallFlag = True Then
                ' When mSymeMex is set, the hang-up is skipped but the flag is still cleared, so
                ' the next tick places a new call.
                If Not modMain.myApp.mSymeMex Then
                    modMain.myApp.mainForm.Disconnect()
                End If
                bCallFlag = False
            Else
                modMain.myApp.MakeCall("113")
                bCallFlag = True
                nCounter = nCounter + 1
                Label1.Text = CStr(nCounter)
            End If
        Else
            ' Reached only once the limit is met and no call is pending; resetting both counters
            ' lets the next batch start from zero.
            nCounter = 0
            nMax = 0
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub btnStopMakeCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' bCallFlag is left unchanged, so if a call was pending, the first tick of a later batch
        ' hangs it up before placing a new one.
        nCounter = 0
        nMax = 0
        Timer1.Enabled = False
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FreeMemory()

    End Sub
    Private Sub btnTMCMakeCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTMCMakeCall.Click
        modMain.myApp.MakeCall(tbTMCMakeCall.Text)
    End Sub


    Private sLogMsg As String
    ''' <summary>
    ''' May be called from any thread; Invoke runs LogText on the form's UI thread and waits for it
    ''' to finish.
    ''' </summary>
    Friend Sub LogLine(ByVal sMsg As String)
        Me.Invoke(New Action(Of String)(AddressOf LogText), sMsg)
    End Sub
    Private Sub LogText(ByVal sText As String)
        ' The text is passed to Log through this field rather than as an argument.
        sLogMsg = sText
        Log()
    End Sub
    Private Sub Log()
        ' The list is emptied once it holds more than 100 entries, so it never holds more than
        ' 101; new entries always go to the top.
        If ListBox1.Items.Count > 100 Then ListBox1.Items.Clear()
        ListBox1.Items.Insert(0, sLogMsg)
    End Sub
    Private Sub btnTMCSaveCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTMCSaveCall.Click
        ' Sends fixed sample values, so the record can be saved without a real call.
        modMain.myApp.SaveSymeMexRecord("1", "222", "Nowak", "111", "Adam", "39498,3999421296", "1,38888888905058E-02", "Test Subject", "Test Body")
    End Sub

    Private Sub btnTMCAddNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTMCAddNote.Click
        Dim AnswerSubject As String = ""
        Dim AnswerBody As String = ""
        ' After the call, the two answer strings are shown in the log list.
        modMain.myApp.AddNote("1", "222", "Nowak", "111", "Adam", "39498,3999421296", "1,38888888905058E-02", "Test Subject", "Test Body", "1", AnswerSubject, AnswerBody)
        ListBox1.Items.Insert(0, AnswerSubject)
        ' Inserting both at index 0 puts the body above the subject.
        ListBox1.Items.Insert(0, AnswerBody)
    End Sub

    Private Sub btnTMCShowInternal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTMCShowInternal.Click
        modMain.myApp.ShowInternalList()
    End Sub

    Private Sub btnTMCConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTMCConfig.Click
        modMain.myApp.ShowInternalConfiguration()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Label4.Text = getCountryCode()
    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Label5.Text = getAreaCode()
    End Sub

#Region "Register - test clsCTIClient"
    Private WithEvents oCTIClientReg As clsCTIClientRegistry

    Private Sub cbTestCTIClient_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTestCTIClient.CheckedChanged
        If cbTestCTIClient.Checked Then
            ' Checking the box creates a registry client; unchecking releases it, and because the
            ' field is WithEvents, its handlers are detached.
            oCTIClientReg = New clsCTIClientRegistry
        Else
            oCTIClientReg = Nothing
        End If
    End Sub

    Private sRegValue As String

    Private Sub SetRegValueToTextBox()
        tbRegRead.Text = sRegValue
    End Sub

    ''' <summary>
    ''' The event may be raised off the UI thread, so the value is stored first and the text box is
    ''' updated through Invoke.
    ''' </summary>
    Private Sub oCTIClientReg_RegistryChanged(ByVal sValue As String) Handles oCTIClientReg.RegistryChanged
        sRegValue = sValue
        Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf SetRegValueToTextBox))
    End Sub


    Private Sub btnRegWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegWrite.Click
        ' Writes only while the test checkbox is on.
        If oCTIClientReg IsNot Nothing Then
            oCTIClientReg.WriteRegistry(cobRegWrite.Text)
        End If
    End Sub

    Private Sub btnReadReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadReg.Click
    End Sub
#End Region

#Region "Test CTI Client data exchange registry"

    Private oCTI_Client_DataExchange As clsCTI_Client_DataExchange

    Private Sub cbTestCTIClientExchange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTestCTIClientExchange.CheckedChanged
        Try
            If cbTestCTIClientExchange.Checked Then
                ' The factory builds the exchange object for myApp, and exchanging starts at once.
                oCTI_Client_DataExchange = clsCTI_Client_DataExchange_Factory.CTI_Client_DataExchange_Create(modMain.myApp)
                oCTI_Client_DataExchange.Start_Exchanging()
            Else
                ' Any failure when starting or stopping is reported through ErrorAction instead of
                ' being thrown.
                oCTI_Client_DataExchange.Stop_Exchanging()
                oCTI_Client_DataExchange = Nothing
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub btnWriteRegEx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteRegEx.Click
        Try
            ' Writes the text chosen in cbWriteParam as the Contact_Open value under the
            ' DataExchange\braraVio key in the current user's hive.
            WriteRegValueHKCU_CTI_Client("DataExchange\braraVio", "Contact_Open", cbWriteParam.Text)
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

End Class
