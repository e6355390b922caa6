' Builds and persists the main window's call-journal view. A column table in lvProtocolClomuns is
' filled with defaults, visibility and widths from the user settings, and translated texts, then
' turned into the list view's headers. The Load handler reads configuration, journal records and
' the telephone line before it restores window layout, toolbar, note panel and tray options;
' SaveBeforeHide writes the same settings back, so the key names must match in both places.
' Selecting a journal entry copies its note title and body into the edit boxes, whose change
' handlers write edits back under the same protocol key. SaveBeforeClose closes the line, saves
' configuration and journal, and releases resources.
Option Explicit On

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Guards SaveBeforeClose against running again while a run is in progress; it is reset when
    ''' that run ends, whether it succeeds or fails.
    ''' </summary>
    Private n_saveBeforeClose As Boolean


    ''' <summary>
    ''' Sets the fixed name, header text, default width and icon flag of all eleven columns, then
    ''' decides visibility from the stored per-column setting, which SaveBeforeHide writes as the
    ''' column's width.
    ''' </summary>
    Private Sub FillDefaultProtocolColumn()
        Dim bColVisibleFromINI As Boolean
        Dim sColSettingFromINI As String

        Try
            ' The icon column keeps this header text only in the table; SetColumns gives icon
            ' columns an empty header.
            lvProtocolClomuns(0).name = "ico"
            lvProtocolClomuns(0).text = "State"
            lvProtocolClomuns(0).width = 20
            lvProtocolClomuns(0).icon = True

            lvProtocolClomuns(1).name = "name"
            lvProtocolClomuns(1).text = "Name"
            lvProtocolClomuns(1).width = 100

            lvProtocolClomuns(2).name = "subject"
            lvProtocolClomuns(2).text = "Subject"
            lvProtocolClomuns(2).width = 160

            lvProtocolClomuns(3).name = "duration"
            lvProtocolClomuns(3).text = "Duration"
            lvProtocolClomuns(3).width = 60

            lvProtocolClomuns(4).name = "externalNr"
            lvProtocolClomuns(4).text = "External Number"
            lvProtocolClomuns(4).width = 120

            lvProtocolClomuns(5).name = "Date"
            lvProtocolClomuns(5).text = "Date"
            lvProtocolClomuns(5).width = 80

            lvProtocolClomuns(6).name = "Time"
            lvProtocolClomuns(6).text = "Time"
            lvProtocolClomuns(6).width = 80

            lvProtocolClomuns(7).name = "Charges"
            lvProtocolClomuns(7).text = "Charges"
            lvProtocolClomuns(7).width = 60

            lvProtocolClomuns(8).name = "InternalName"
            lvProtocolClomuns(8).text = "Internal Name"
            lvProtocolClomuns(8).width = 120

            lvProtocolClomuns(9).name = "InternalNr"
            lvProtocolClomuns(9).text = "Internal Number"
            lvProtocolClomuns(9).width = 120

            ' Hidden helper column with width 0. LVProtocol_ColumnClick sorts on it when the Date
            ' column is clicked.
            lvProtocolClomuns(10).name = "DateAndTime"
            lvProtocolClomuns(10).text = "DateAndTime"
            lvProtocolClomuns(10).width = 0

            ' A column becomes visible only when its stored value parses to more than 0. For
            ' example, "120" for Charges shows it, while "0" or a missing key leaves its flag as
            ' it was. A non-numeric value makes CInt throw, and the catch then ends the loop for
            ' the remaining columns.
            For i As Integer = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                sColSettingFromINI = myApp.oConfiguration.GetConfigValueA($"PELDEVEX_UserSettings.PELDEVEX_Column{lvProtocolClomuns(i).name}", "")
                If Not String.IsNullOrWhiteSpace(sColSettingFromINI) Then
                    If CInt(sColSettingFromINI) > 0 Then
                        lvProtocolClomuns(i).visible = True
                        bColVisibleFromINI = True
                    End If
                End If
            Next

            ' If no stored value made any column visible, for example on first start with no
            ' settings, every column is shown so the list is never empty. The DateAndTime column
            ' still gets width 0 from its default.
            If Not bColVisibleFromINI Then
                For i As Integer = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                    lvProtocolClomuns(i).visible = True
                Next
            End If

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the English default header texts of columns 0 to 9 with language texts 1 to 10;
    ''' column 10 keeps its text. If myApp.Lang is Nothing, the first call throws, the catch logs
    ''' it, and the defaults set just before remain.
    ''' </summary>
    Private Sub LoadAllColumns()
        Try
            lvProtocolClomuns(0).text = myApp.Lang.Text(1, "")
            lvProtocolClomuns(1).text = myApp.Lang.Text(2, "")
            lvProtocolClomuns(2).text = myApp.Lang.Text(3, "")
            lvProtocolClomuns(3).text = myApp.Lang.Text(4, "")
            lvProtocolClomuns(4).text = myApp.Lang.Text(5, "")
            lvProtocolClomuns(5).text = myApp.Lang.Text(6, "")
            lvProtocolClomuns(6).text = myApp.Lang.Text(7, "")
            lvProtocolClomuns(7).text = myApp.Lang.Text(8, "")
            lvProtocolClomuns(8).text = myApp.Lang.Text(9, "")
            lvProtocolClomuns(9).text = myApp.Lang.Text(10, "")
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the names of the visible columns in table order, or Nothing if an error is caught.
    ''' </summary>
    Friend Function GetVisibleGridColumns() As String()
        Dim i As Integer
        Dim nCount As Integer
        Dim nColCount As Integer
        Dim arrColumns() As String

        Try
            'count visible columns
            For i = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                If lvProtocolClomuns(i).visible Then
                    ' The first pass only counts, so the array can be sized exactly before the
                    ' second pass fills it.
                    Inc(nCount)
                End If
            Next
            ' Turns the count into an upper bound for ReDim. With columns 0, 2 and 5 visible,
            ' nCount goes 3 to 2 and the array holds three names; with none visible it becomes -1,
            ' and ReDim then gives an empty array.
            nCount -= 1

            'save and count visible columns in array
            ReDim arrColumns(nCount)
            For i = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                If lvProtocolClomuns(i).visible Then
                    arrColumns(nColCount) = lvProtocolClomuns(i).name
                    Inc(nColCount)
                End If
            Next

            GetVisibleGridColumns = arrColumns

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            GetVisibleGridColumns = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds all list view headers from lvProtocolClomuns. Pass False to reuse the table as it
    ''' is, without resetting defaults and translations.
    ''' </summary>
    Friend Sub SetColumns(Optional fillDefault As Boolean = True)
        Try
            If fillDefault Then
                FillDefaultProtocolColumn()
                LoadAllColumns()
            End If
            LVProtocol.Columns.Clear()
            For i As Integer = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                ' ColHeader is used so that each header carries the ascending flag that
                ' LVProtocol_ColumnClick toggles.
                Dim c As ColumnHeader = New ColHeader
                c.Name = lvProtocolClomuns(i).name
                If lvProtocolClomuns(i).icon = True Then
                    c.Text = ""
                Else
                    c.Text = lvProtocolClomuns(i).text
                End If
                ' Hidden columns are still added, with width 0, so column indexes always match the
                ' table and the fixed sub-item positions used elsewhere.
                If lvProtocolClomuns(i).visible = True Then
                    Dim sValue = myApp.oConfiguration.GetConfigValueA($"PELDEVEX_UserSettings.PELDEVEX_Column{lvProtocolClomuns(i).name}", "")
                    ' A stored width of 0 or none falls back to the table default. For example, a
                    ' stored "0" for a column made visible by the show-all fallback gets its
                    ' default, such as 60 for Duration.
                    If String.IsNullOrWhiteSpace(sValue) OrElse CInt(sValue) = 0 Then
                        c.Width = lvProtocolClomuns(i).width
                    Else
                        c.Width = CInt(sValue)
                    End If
                Else
                    c.Width = 0
                End If
                LVProtocol.Columns.Add(c)
            Next

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clamps a restored window value to a minimum: Top, Left and unknown types to at least 0,
    ''' Width and Height to at least 385. For example, ("Width", 300) gives 385 and ("Top", -20)
    ''' gives 0.
    ''' </summary>
    Private Function CheckFormSize(sType As String, nValue As Integer) As Integer
        Select Case sType
            Case "Top"
                'mind. 0 
                If nValue < 0 Then
                    CheckFormSize = 0
                Else
                    CheckFormSize = nValue
                End If

            Case "Left"
                'mind. 0 
                If nValue < 0 Then
                    CheckFormSize = 0
                Else
                    CheckFormSize = nValue
                End If

            Case "Width"
                'mind. 385 damit die Checkboxen sichtbar sind
                If nValue < 385 Then
                    CheckFormSize = 385
                Else
                    CheckFormSize = nValue
                End If

            Case "Height"
                'mind. 385 
                If nValue < 385 Then
                    CheckFormSize = 385
                Else
                    CheckFormSize = nValue
                End If

            Case Else
                'mind. 0 
                If nValue < 0 Then
                    CheckFormSize = 0
                Else
                    CheckFormSize = nValue
                End If

        End Select
    End Function

    ''' <summary>
    ''' Startup order matters: the database and configuration must be ready before any setting is
    ''' read, and translation must run before SetColumns so its header texts are built from the
    ''' loaded language.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Long
        Dim sSetting As String
        Dim liRecentCallLimit As Integer = 0


        Try
            If myApp.oDatabase.bStartLocal Then
                myApp.oDatabase.Open()
            End If

            myApp.oConfiguration.Read()

            ' The journal read is capped by the stored record limit only when the limit flag is
            ' "1" (the default). Otherwise, or when no limit is stored, 100 records are read.
            If myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1") = "1" Then
                liRecentCallLimit = CInt(myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "100"))
            Else
                liRecentCallLimit = 100
            End If

            myApp.oProtocolCalls.Read(liRecentCallLimit)
            'this reads phone and line settings
            myApp.oPhoneFunctions.Line_Open_And_Properties_Read(myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", ""))

            ' Translation and key-name translation are skipped when no language object exists.
            If Not myApp.Lang Is Nothing Then
                myApp.Lang.TranslateForm(Me)
                TranslateKeyNames()
            End If

            SetColumns()

            SetHelpFile()

            SetEnableDisableMenuAfterListSelection()

            ' Removes the image margin from each top-level drop-down menu.
            CType(FileToolStripMenuItem.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
            CType(EditToolStripMenuItem.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
            CType(CallToolStripMenuItem.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
            CType(ToolsToolStripMenuItem.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
            CType(ToolStripMenuItem2.DropDown, ToolStripDropDownMenu).ShowImageMargin = False

            ' Restores up to ten history entries stored under index keys 0 to 9, skipping empty
            ' ones and keeping their order. SaveBeforeHide writes one key per item, so items after
            ' the tenth are not read back here.
            For i = 0 To 9
                sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ComboIndex" & i, "")
                If sSetting <> "" Then
                    Me.tCbHist.Items.Insert(tCbHist.Items.Count, sSetting)
                End If
            Next

            Me.Width = CheckFormSize("Width", CInt(myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Width", "385")))
            Me.Height = CheckFormSize("Height", CInt(myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Height", "385")))
            ' The window is centered only when both Top and Left are unset. If either one is
            ' stored, both are applied and a missing one defaults to 0.
            If "" = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Top", "") And "" = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Left", "") Then
                Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            Else
                Me.Top = CheckFormSize("Top", CInt(myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Top", "0")))
                Me.Left = CheckFormSize("Left", CInt(myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Left", "0")))
            End If

            ' The toolbar and status bar default to shown ("1") and the note panel to hidden
            ' ("0"). Each menu check mark mirrors the control so the menu toggles start in sync.
            sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ToolbarFlag", "1")
            If sSetting = "1" Then
                Me.ToolStripMain.Visible = True
                Me.ToolbarToolStripMenuItem.Checked = True
            Else
                Me.ToolStripMain.Visible = False
                Me.ToolbarToolStripMenuItem.Checked = False
            End If

            sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_NoteFlag", "0")
            If sSetting = "1" Then
                Me.SplitContainer1.Panel2Collapsed = False
                Me.NoteToolStripMenuItem.Checked = True
            Else
                Me.SplitContainer1.Panel2Collapsed = True
                Me.NoteToolStripMenuItem.Checked = False
            End If

            sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_StatusFlag", "1")
            If sSetting = "1" Then
                Me.StatusBarMain.Visible = True
                Me.StatusbarToolStripMenuItem.Checked = True
            Else
                Me.StatusBarMain.Visible = False
                Me.StatusbarToolStripMenuItem.Checked = False
            End If

            ' In standalone mode the tray options are hidden and their stored values are ignored.
            ' The Shown and Resize handlers also test Standalone, so tray behaviour never applies
            ' there.
            If myApp.Standalone Then
                ToolStripSeparator1.Visible = False
                MinimizeToSystemTrayToolStripMenuItem.Visible = False
                StartMinimizedToolStripMenuItem.Visible = False
            Else
                sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_MinimizeToTray", "0")
                If sSetting = "1" Then
                    Me.MinimizeToSystemTrayToolStripMenuItem.Checked = True
                Else
                    Me.MinimizeToSystemTrayToolStripMenuItem.Checked = False
                End If

                sSetting = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_StartMinimized", "0")
                If sSetting = "1" Then
                    Me.StartMinimizedToolStripMenuItem.Checked = True
                Else
                    Me.StartMinimizedToolStripMenuItem.Checked = False
                End If
            End If

            HookKeyboard()

            'Debug's
            sSetting = myApp.oConfiguration.GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugMode", "0")
            If sSetting = "1" Then
                Me.TestToolStripMenuItem.Visible = True
            End If

            sSetting = myApp.oConfiguration.GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugTapiMode", "0")
            ' Each debug setting read here is written back under the same key with the value just
            ' read.
            myApp.oConfiguration.SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugTapiMode", sSetting)
            If sSetting = "1" Then
                myApp.oPhoneFunctions.bLogTapi = True
            End If

            sSetting = myApp.oConfiguration.GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugSearchMode", "0")
            myApp.oConfiguration.SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugSearchMode", sSetting)
            If sSetting = "1" Then
                myApp.oDatabase.bLogSearch = True
            End If

            FreeMemory()

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the window is displayed, so the prompts below appear over the visible form.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If Not myApp.mLineOpen Then
            ' A configured but unopened line means telephony setup failed, so the user gets a
            ' warning. With no line name at all, the user is asked whether to open the options
            ' now.
            If myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", "") <> "" Then
                WarningMessage(myApp.Lang.Text(71, "Error initialising Windows Telephony! You can't dial out or take incoming calls. Check the socket, cable and telephone."))
            Else
                If MsgBox(myApp.Lang.Text(103, "braraVio Phone wurde noch nicht konfiguriert. Möchten Sie die Einstellungen jetzt vornehmen?"), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                    Options(True)
                End If
            End If
        End If
        ' Start-minimized hides the window right after showing it, except in standalone mode.
        If StartMinimizedToolStripMenuItem.Checked And Not myApp.Standalone Then
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Keeps lSelectAsk as wide as the form, and implements minimize-to-tray.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        lSelectAsk.Width = Me.Width

        If (WindowState = FormWindowState.Minimized) And MinimizeToSystemTrayToolStripMenuItem.Checked And Not myApp.Standalone Then
            ' The state is set back to Normal before hiding, so the window reappears restored
            ' rather than minimized when it is shown again.
            WindowState = FormWindowState.Normal
            NotifyAppIsRunning()
            Me.Hide()
        End If
    End Sub
    Private Sub LVProtocol_DoubleClick(sender As Object, e As EventArgs) Handles LVProtocol.DoubleClick
        Connect()
    End Sub
    Private Sub LVProtocol_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LVProtocol.MouseUp
    End Sub

    ''' <summary>
    ''' Same selection handling as LVProtocol_SelectedIndexChanged, callable without a list event.
    ''' </summary>
    Private Sub CheckListOfCalls()
        Dim sKey As String

        Try
            sKey = GetCallProtocolKeyBySelection()

            myApp.oProtocolCalls.SetSelected(sKey)

            'cancel
            If sKey <> "" And sKey <> "NO" Then
                SetEnableDisableMenuAfterListSelection()
                If LVProtocol.SelectedItems.Count = 1 Then

                    tbSubject.Text = myApp.oProtocolCalls.GetNoteTitleByProtocolKey(sKey)
                    tbNote.Text = myApp.oProtocolCalls.GetNoteBodyByProtocolKey(sKey)
                    Me.pNotice.Enabled = True

                    If myApp.oProtocolCalls.GetIsSavedProtocolKey(sKey) Then
                        Me.pNotice.Enabled = False
                        Me.SaveCallDataToolStripMenuItem.Enabled = False
                        Me.tBtnSave.Enabled = False
                    End If

                End If
            End If

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' The selection key is passed to SetSelected even when it is empty or "NO". Those two values
    ''' then stop the rest, so the note boxes keep their contents.
    ''' </summary>
    Private Sub LVProtocol_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LVProtocol.SelectedIndexChanged
        Dim sKey As String

        Try
            sKey = GetCallProtocolKeyBySelection()

            myApp.oProtocolCalls.SetSelected(sKey)

            'cancel
            If sKey <> "" And sKey <> "NO" Then
                SetEnableDisableMenuAfterListSelection()
                ' Note fields load only for a single selection. Setting the boxes fires their
                ' TextChanged handlers, which compare against the stored values, so loading writes
                ' nothing back.
                If LVProtocol.SelectedItems.Count = 1 Then

                    tbSubject.Text = myApp.oProtocolCalls.GetNoteTitleByProtocolKey(sKey)
                    tbNote.Text = myApp.oProtocolCalls.GetNoteBodyByProtocolKey(sKey)
                    Me.pNotice.Enabled = True

                    ' Entries that are already saved get a read-only note panel, and both save
                    ' commands are disabled.
                    If myApp.oProtocolCalls.GetIsSavedProtocolKey(sKey) Then
                        Me.pNotice.Enabled = False
                        Me.SaveCallDataToolStripMenuItem.Enabled = False
                        Me.tBtnSave.Enabled = False
                    End If

                End If
            End If

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores subject edits under the selected entry's key and mirrors them into the Subject
    ''' sub-item (index 2) of the list item whose key equals the protocol key.
    ''' </summary>
    Private Sub tbSubject_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbSubject.TextChanged
        Dim sKey As String

        Try
            sKey = GetCallProtocolKeyBySelection()
            'cancel
            If sKey <> "" And sKey <> "NO" Then

                ' The write happens only on a real difference, so text put into the box from a
                ' selection leaves the stored title untouched.
                If myApp.oProtocolCalls.GetNoteTitleByProtocolKey(sKey) <> tbSubject.Text Then
                    myApp.oProtocolCalls.SetNoteTitleByProtocolKey(sKey, tbSubject.Text)
                End If

                LVProtocol.Items(sKey).SubItems(2).Text = tbSubject.Text 'subject
                LVProtocol.Update()
            End If

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Stores note body edits for the selected entry. As with the subject, it writes only when the
    ''' text differs from the stored body.
    ''' </summary>
    Private Sub tbNote_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tbNote.TextChanged
        Dim sKey As String

        Try
            sKey = GetCallProtocolKeyBySelection()
            'cancel
            If sKey <> "" And sKey <> "NO" Then
                If myApp.oProtocolCalls.GetNoteBodyByProtocolKey(sKey) <> tbNote.Text Then
                    myApp.oProtocolCalls.SetNoteBodyByProtocolKey(sKey, tbNote.Text)
                End If
            End If

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        frmTest.Show()
    End Sub

    ''' <summary>
    ''' This menu item is made visible only in debug mode during Load.
    ''' </summary>
    Private Sub TestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestToolStripMenuItem.Click
        frmTest.Show()
    End Sub

    ''' <summary>
    ''' Sorts the list by the clicked column, alternating ascending and descending on each click of
    ''' the same header.
    ''' </summary>
    Private Sub LVProtocol_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles LVProtocol.ColumnClick
        Dim objColumn As ColHeader
        Dim nTemp As Integer
        Dim itemsList As ArrayList
        Static iCol As Integer = -1


        Try
            ' Clicking Date (index 5) sorts by the hidden DateAndTime column (index 10), so
            ' entries sort by their combined date and time. The direction flag toggled is that of
            ' column 10.
            If e.Column = 5 Then
                iCol = 10
            Else
                iCol = e.Column
            End If

            objColumn = LVProtocol.Columns.Item(iCol)

            'reverse Asc/Desc
            objColumn.ascending = Not objColumn.ascending

            ' Items are wrapped with the sort column, sorted in an ArrayList, then the list is
            ' cleared and refilled. BeginUpdate stops the list from repainting until EndUpdate.
            nTemp = LVProtocol.Items.Count 'remember item count
            LVProtocol.BeginUpdate() 'improve performance on large lists
            'copy to sortable arraylist
            itemsList = New ArrayList()
            Dim i As Integer
            For i = 0 To nTemp - 1
                itemsList.Add(New SortWrapper(LVProtocol.Items(i), iCol))
            Next i
            'do the sort
            itemsList.Sort(0, itemsList.Count, New SortWrapper.SortComparer(objColumn.ascending))
            'empty the listview and refill with sorted entries
            LVProtocol.Items.Clear()
            For i = 0 To nTemp - 1
                LVProtocol.Items.Add(CType(itemsList.Item(i), SortWrapper).sortItem)
            Next i
            LVProtocol.EndUpdate()

        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current UI state into configuration values using the same keys the Load handler
    ''' and FillDefaultProtocolColumn read.
    ''' </summary>
    Friend Sub SaveBeforeHide()
        Dim l As Long
        Dim lMax As Long
        Dim sSetting As String
        Dim col As System.Windows.Forms.ColumnHeader


        Try
            lMax = tCbHist.Items.Count - 1
            For l = 0 To lMax
                ' One key per history item, indexed from 0. The Load handler reads back only
                ' indexes 0 to 9.
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ComboIndex" & l, tCbHist.Items.Item(CInt(l)).ToString)
            Next l

            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_SplitterDistance", SplitContainer1.SplitterDistance)

            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Width", Me.Width)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Height", Me.Height)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Top", Me.Top)
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Left", Me.Left)

            If Me.ToolStripMain.Visible Then
                sSetting = "1"
            Else
                sSetting = "0"
            End If
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ToolbarFlag", sSetting)

            ' The note flag is the inverse of Panel2Collapsed, matching the Load handler, where
            ' "1" expands the panel.
            If Me.SplitContainer1.Panel2Collapsed Then
                sSetting = "0"
            Else
                sSetting = "1"
            End If

            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_NoteFlag", sSetting)

            If Me.StatusBarMain.Visible Then
                sSetting = "1"
            Else
                sSetting = "0"
            End If
            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_StatusFlag", sSetting)

            ' Widths are saved under each column's name. At the next start a saved 0 makes
            ' FillDefaultProtocolColumn leave that column hidden, unless no column has a width
            ' above 0, and a positive width is restored by SetColumns.
            For Each col In LVProtocol.Columns
                myApp.oConfiguration.SetConfigValueA($"PELDEVEX_UserSettings.PELDEVEX_Column{col.Name}", col.Width)
            Next

            If MinimizeToSystemTrayToolStripMenuItem.Checked Then
                sSetting = "1"
            Else
                sSetting = "0"
            End If

            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_MinimizeToTray", sSetting)

            If StartMinimizedToolStripMenuItem.Checked Then
                sSetting = "1"
            Else
                sSetting = "0"
            End If

            myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_StartMinimized", sSetting)
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shutdown order: close the line if it is open, uninitialise telephony, save configuration and
    ''' the journal, remove the keyboard hook, then close a locally started database.
    ''' </summary>
    Friend Sub SaveBeforeClose()
        ' A call made while a run is in progress does nothing. Resetting the flag on both paths
        ' lets a later call run again.
        If Not n_saveBeforeClose Then
            n_saveBeforeClose = True
            Try
                If myApp.mLineOpen Then
                    myApp.oPhoneFunctions.CloseLine()
                End If

                myApp.oPhoneFunctions.Uninit() 'close line and phone and TAPI
                myApp.oConfiguration.Save()
                myApp.oProtocolCalls.Write()

                UnHookKeyboard()
                If myApp.oDatabase.bStartLocal Then
                    myApp.oDatabase.Close()
                End If

                n_saveBeforeClose = False
            Catch ex As Exception
                n_saveBeforeClose = False
                ErrorAction(Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the still-running balloon only the first time the window goes to the tray, because
    ''' _showNotifyIcon is cleared before the tip is shown.
    ''' </summary>
    Private Sub NotifyAppIsRunning()
        If _showNotifyIcon Then
            _showNotifyIcon = False
            NotifyIcon.BalloonTipIcon = ToolTipIcon.Info
            NotifyIcon.BalloonTipText = "peldeVex wird weiter ausgeführt"
            NotifyIcon.BalloonTipTitle = Me.ProductName
            NotifyIcon.ShowBalloonTip(1000)
        End If
    End Sub
End Class
