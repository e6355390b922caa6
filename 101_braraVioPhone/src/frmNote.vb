' Shows one call in a single-row list view and lets the user edit that call's note subject and
' body, writing each edit straight back into the shared call object. On load the form is
' translated and the column table is filled with defaults, then with localized captions. List view
' headers are built from that table, and the call is inserted as the top row under the key
' "Key_00"; later subject edits rewrite that row's Subject cell. Whether the call should be saved
' is held in a checkbox, which is seeded from a configuration value for unsaved calls and written
' back to configuration on OK. Cancel, or Escape on the form or its controls, closes the form with
' a Cancel result.
Option Explicit On
Imports System.Runtime.InteropServices
Imports braraVio.Interop.DbServer
Public Class frmNote
    Const gcMod As String = "frmNote"

    ''' <summary>
    ''' The call shown and edited by this form, assigned by the caller before the form loads. The
    ''' text-change and find handlers use it without a Nothing check and write the note title and
    ''' body into it directly, so the caller sees those edits even after Cancel.
    ''' </summary>
    Friend oCall As TheCall

    '
    '**** Columns ************************************************************************
    '
    Friend Structure rColumn
        Dim name As String
        Dim visible As Boolean
        ''' <summary>
        ''' Byte limits a default width to 255 pixels; SetColumns converts it to Integer only when
        ''' assigning it to the header.
        ''' </summary>
        Dim width As Byte
        Dim text As String
        ''' <summary>
        ''' When True, SetColumns gives the header an empty caption instead of the text.
        ''' </summary>
        Dim icon As Boolean
    End Structure

    '
    ' Indexs für die unterschiedlichen unten kontant angelegten Spalten
    '   
    Const clNoOfColumns As Integer = 10
    ''' <summary>
    ''' These match the table slots for the visible Date column and the hidden DateAndTime column.
    ''' The table has clNoOfColumns as its upper bound, so it holds 11 entries, indexes 0 to 10.
    ''' </summary>
    Const clIndexColumnDate As Integer = 5
    Const clIndexColumnDateAndTime As Integer = 10

    '
    ' Spaltenliste über das gesamte Formular
    '
    Friend lvProtocolClomuns(clNoOfColumns) As rColumn

    '
    '*** Allgemeine Funktionen fuer Grid *************************************************
    '
    Private Sub FillDefaultProtocolColumn()
        ' Slot order must match the order in which AddCall appends sub items, so table index n
        ' describes column n of every row. Slot 0 is the icon column, whose cell is the item's own
        ' text and image rather than a sub item.
        Try
            '
            '
            lvProtocolClomuns(0).name = "ico"
            lvProtocolClomuns(0).text = "State"
            lvProtocolClomuns(0).width = 20
            lvProtocolClomuns(0).icon = True
            lvProtocolClomuns(0).visible = True
            '
            '
            lvProtocolClomuns(1).name = "name"
            lvProtocolClomuns(1).text = "Name"
            lvProtocolClomuns(1).width = 100
            lvProtocolClomuns(1).visible = True
            '
            '
            lvProtocolClomuns(2).name = "subject"
            lvProtocolClomuns(2).text = "Subject"
            lvProtocolClomuns(2).width = 160
            lvProtocolClomuns(2).visible = True
            '
            '
            lvProtocolClomuns(3).name = "duration"
            lvProtocolClomuns(3).text = "Duration"
            lvProtocolClomuns(3).width = 60
            lvProtocolClomuns(3).visible = True
            '
            '
            lvProtocolClomuns(4).name = "externalNr"
            lvProtocolClomuns(4).text = "External Number"
            lvProtocolClomuns(4).width = 120
            lvProtocolClomuns(4).visible = True
            '
            lvProtocolClomuns(5).name = "Date"
            lvProtocolClomuns(5).text = "Date"
            lvProtocolClomuns(5).width = 80
            lvProtocolClomuns(5).visible = True
            '
            '
            lvProtocolClomuns(6).name = "Time"
            lvProtocolClomuns(6).text = "Time"
            lvProtocolClomuns(6).width = 80
            lvProtocolClomuns(6).visible = True
            '
            '
            lvProtocolClomuns(7).name = "Charges"
            lvProtocolClomuns(7).text = "Charges"
            lvProtocolClomuns(7).width = 60
            lvProtocolClomuns(7).visible = True
            '
            '
            lvProtocolClomuns(8).name = "InternalName"
            lvProtocolClomuns(8).text = "Internal Name"
            lvProtocolClomuns(8).width = 120
            lvProtocolClomuns(8).visible = True
            '
            '
            lvProtocolClomuns(9).name = "InternalNr"
            lvProtocolClomuns(9).text = "Internal Number"
            lvProtocolClomuns(9).width = 120
            lvProtocolClomuns(9).visible = True
            '
            '
            lvProtocolClomuns(10).name = "DateAndTime"
            ' Slot 10 holds the sortable "s" timestamp. It is invisible, so GetVisibleGridColumns
            ' leaves it out, but SetColumns still adds a zero-width header for it so its sub item
            ' has a column.
            lvProtocolClomuns(10).text = "DateAndTime"
            lvProtocolClomuns(10).width = 0
            lvProtocolClomuns(10).visible = False
            '
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    '
    '
    Private Sub LoadAllColumns()
        ' Must run after FillDefaultProtocolColumn, which would otherwise overwrite these
        ' captions. Language texts 1 to 10 go to slots 0 to 9, and slot 10 keeps its fixed
        ' caption. Slot 0's caption never reaches the header, because icon columns get an empty
        ' caption.
        Try
            '
            '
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
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    '
    'TUNING 2005/09/23
    Friend Function GetVisibleGridColumns() As String()
        ' Works in two passes: first it counts the visible slots, then it sizes the result and
        ' copies their names in table order. With the defaults, 10 of the 11 slots are visible, so
        ' it returns names from "ico" to "InternalNr" at indexes 0 to 9. On an exception it
        ' returns Nothing.
        Dim i As Integer
        Dim lNoOfVisibleColumns As Integer
        Dim sVisibleColumnNames As String()
        Dim j As Integer
        '
        Try
            '
            ' Ermitteln der Anzahl der sichtbaren Spalten
            '
            For i = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                If lvProtocolClomuns(i).visible Then
                    ' Anzahl der sichtbaren Spalten erhoeht sich um eins
                    Call Inc(lNoOfVisibleColumns)
                End If
            Next
            ' Für die weiter Verarbeitung ist die Set mit 0 beginnend gedacht
            lNoOfVisibleColumns = lNoOfVisibleColumns - 1
            '
            '
            ' Erzeugung der Feldspezifizierung
            '
            ReDim sVisibleColumnNames(lNoOfVisibleColumns)
            '
            '
            ' Zuweisung der sichbaren Namen der Spalten
            '
            For i = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                If lvProtocolClomuns(i).visible Then
                    ' j starts at 0 implicitly and advances only on visible slots, so the result
                    ' has no gaps.
                    sVisibleColumnNames(j) = lvProtocolClomuns(i).name
                    Call Inc(j)
                End If
            Next
            '
            '
            GetVisibleGridColumns = sVisibleColumnNames
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetVisibleGridColumns = Nothing
        End Try
    End Function
    '

    Private Sub SetColumns()
        ' Rebuilds every header from scratch each time it is called, after first refreshing the
        ' table with defaults and then with captions.
        Try
            '
            '
            ' Verfuegbare Spalten zu Grid festsetzen
            '
            Call FillDefaultProtocolColumn()
            '
            ' Fehlende Spalten aendern
            '
            Call LoadAllColumns()
            '
            '
            ' Ermittlung der sichbaren Spalten
            '
            GetVisibleGridColumns()
            '
            '
            lvProtocol.Columns.Clear()
            '
            '
            Dim cohCurr As System.Windows.Forms.ColumnHeader
            Dim clmCurrent As Integer
            '
            ' Einmaliger Aufruf Hinzufuegen
            '
            For clmCurrent = lvProtocolClomuns.GetLowerBound(0) To lvProtocolClomuns.GetUpperBound(0)
                '
                '
                ' Shared columns objects use to be declared like this.
                ' Otherwise lots of tricky wise
                ' 
                cohCurr = New ColHeader
                '
                '
                cohCurr.Name = lvProtocolClomuns(clmCurrent).name
                '
                If lvProtocolClomuns(clmCurrent).icon Then
                    ' Icon columns show only images, so their header caption is left empty.
                    cohCurr.Text = ""
                Else
                    cohCurr.Text = lvProtocolClomuns(clmCurrent).text
                End If
                '
                ' Setzen der Size des cols
                '
                If lvProtocolClomuns(clmCurrent).visible Then
                    cohCurr.Width = CInt(lvProtocolClomuns(clmCurrent).width)
                Else
                    ' Hidden columns stay in the header collection with zero width, so header
                    ' indexes keep matching table indexes and sub item positions.
                    cohCurr.Width = 0
                End If
                '
                '
                lvProtocol.Columns.Add(cohCurr)
                '
            Next
            '
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)

        End Try
    End Sub
    '
    '*** *********************************************************************************
    '*** Protocol Liste
    Private Function GetDoublePosition(ByVal sNumber As String) As String
        ' Pads a one-character string to two characters, so "7" becomes "07" and "" becomes "0".
        ' Strings of two or more characters, such as "12", are returned unchanged. Used for the
        ' parts of the Duration column.
        Try
            GetDoublePosition = sNumber
            If Len(sNumber) < 2 Then
                GetDoublePosition = "0" & sNumber
            End If
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetDoublePosition = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the start time as "HH:mm" and, for a connected call, appends the end time computed
    ''' as start plus duration. For example, a start of 14:05:00 with a duration of 00:12:30 gives
    ''' "14:05 - 14:17", because seconds are cut off by the format. A call that was not connected
    ''' gives "14:05". Returns "" on an exception.
    ''' </summary>
    Private Function GetTimeFromTo(ByVal dTimeStart As Date, ByVal dTimeDelta As TimeSpan, ByVal bWasConnected As Boolean) As String
        Dim dTimeReturn As String
        Dim dTimeEnd As Date
        '
        Try
            '
            dTimeReturn = dTimeStart.ToString("HH:mm")
            '
            If bWasConnected Then
                dTimeEnd = dTimeStart + dTimeDelta
                dTimeReturn = dTimeReturn & " - " & dTimeEnd.ToString("HH:mm")
            End If
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            dTimeReturn = ""
        End Try
        '
        '
        GetTimeFromTo = dTimeReturn


    End Function

    ''' <summary>
    ''' Joins the caller name, the external number and the time range with "; ". The internal name
    ''' and the internal number are appended only when they are not empty, so a call without them
    ''' yields three parts.
    ''' </summary>
    Private Function GetToolTip(ByVal c As TheCall) As String
        Dim sReturn As String = ""
        '
        Try

            sReturn = c.EX_CallerName
            '
            sReturn = sReturn & "; " & c.EX_ExternalPhoneNo
            '
            sReturn = sReturn & "; " & GetTimeFromTo(c.EX_BeginTime, c.EX_ConnectedTime, c.EX_WasConnected)
            '
            If c.EX_InternalName <> "" Then sReturn = sReturn & "; " & c.EX_InternalName
            If c.EX_InternalPhoneNo <> "" Then sReturn = sReturn & "; " & c.EX_InternalPhoneNo
            '
            '
            GetToolTip = sReturn
            '
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetToolTip = ""
        End Try
    End Function
    '
    ' Adds thw Call to protocol at top (first entry).
    '
    Friend Sub AddCall(ByVal c As TheCall)
        Try

            Dim itemx As System.Windows.Forms.ListViewItem
            ' New rows always go in at index 0 under the fixed key "Key_00", which
            ' tbxSubject_TextChanged uses to find the row. The sub items appended below follow the
            ' table order: name, subject, duration, external number, date, time, charges (always
            ' empty), internal name, internal number and the "s" timestamp. Duration is built from
            ' the hours, minutes and seconds components padded to two digits, so 1h 2m 3s shows as
            ' "01:02:03". At the end the tooltip is set on the whole list view from the form's
            ' oCall.
            itemx = lvProtocol.Items.Insert(0, "Key_00", "", CInt(c.EX_IconIndex))
            ' The image index is also set here, alongside the one passed to Insert.
            itemx.ImageIndex = CInt(c.EX_IconIndex)

            '
            ' Name
            '
            itemx.SubItems.Add(c.EX_CallerName)
            '
            ' Subject
            '
            itemx.SubItems.Add(c.EX_NoteTitle)
            '
            ' Duration

            '
            itemx.SubItems.Add(GetDoublePosition(CStr(c.EX_ConnectedTime.Hours)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Minutes)) & ":" & GetDoublePosition(CStr(c.EX_ConnectedTime.Seconds)))
            '
            ' ExternalNr
            '
            itemx.SubItems.Add(c.EX_ExternalPhoneNo)
            '
            ' Date
            '
            itemx.SubItems.Add(c.EX_BeginTime.ToString("d"))
            '
            ' Time
            '
            itemx.SubItems.Add(GetTimeFromTo(c.EX_BeginTime, c.EX_ConnectedTime, c.EX_WasConnected))
            '
            ' Charges
            '
            itemx.SubItems.Add("")
            '
            'Interbal Name
            '
            itemx.SubItems.Add(c.EX_InternalName)
            '
            ' Internal Nr
            '
            itemx.SubItems.Add(c.EX_InternalPhoneNo)
            '
            ' Date and Time for sorting. User s invers a ".ToSting("s")"
            '
            itemx.SubItems.Add(c.EX_BeginTime.ToString("s"))
            '
            ToolTip1.SetToolTip(lvProtocol, GetToolTip(oCall))

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    '
    Private Sub frmNote_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The columns must exist before AddCall appends sub items to the row. When oCall is
        ' Nothing, the list stays empty and the save checkbox keeps its designer state.
        Try
            '
            If Not myApp.Lang Is Nothing Then myApp.Lang.TranslateForm(Me)
            Call SetColumns()
            If oCall IsNot Nothing Then
                '
                AddCall(oCall)
                '
                '
                tbxSubject.Text = oCall.EX_NoteTitle
                tbxNote.Text = oCall.EX_NoteBody
                '
                If oCall.EX_IsSaved Then
                    ' "Jetzt Save" muss Aus "Alter-Note" bleiben und Kontaktespeichern-Groupe 
                    tbxSubject.Enabled = False
                    ' For an already saved call, both text boxes are locked and the save checkbox
                    ' is cleared and disabled. As a result, OK leaves the stored preference
                    ' untouched.
                    tbxNote.Enabled = False
                    GoToSaveCallData = False
                    ' Saving option is not posible, because data is already saced
                    cbxSaveRecord.Enabled = False
                Else
                    ' Save is posible. State is set from registry
                    If myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_GoToSave", "1") = "1" Then
                        ' For an unsaved call, the checkbox is checked when the stored preference
                        ' is "1", which is also the default when no value is stored. Any other
                        ' value leaves the checkbox in its designer state.
                        GoToSaveCallData = True
                    End If
                End If
                '
                '
            End If
            '
            tbxSubject.Focus()
            ' Places the caret in the subject box so the user can type immediately.
            tbxSubject.Select()
            '

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub tbxSubject_TextChanged(sender As Object, e As EventArgs) Handles tbxSubject.TextChanged
        Try
            ' Mirrors the subject into sub item 2 (Subject) of the "Key_00" row and into the call
            ' itself. Update forces a repaint so the cell changes while the user types.
            lvProtocol.Items("Key_00").SubItems(2).Text = tbxSubject.Text
            oCall.EX_NoteTitle = tbxSubject.Text
            lvProtocol.Update()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub tbxNote_TextChanged(sender As Object, e As EventArgs) Handles tbxNote.TextChanged
        Try
            ' Each keystroke is written straight into the call. Nothing is buffered, so Cancel
            ' does not undo it.
            oCall.EX_NoteBody = tbxNote.Text
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    '
    '
    Private Function CheckNote() As Boolean
        CheckNote = True
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The result is set before the form closes, so the caller reads OK.
        If CheckNote() Then
            ' TuneUp 2007/04/28 Vorher kam gleich vom Sender Click-Event "OK"
            DialogResult = System.Windows.Forms.DialogResult.OK
            If Not oCall.EX_IsSaved Then

                ' Hint: Wert= "0" immer verwenden, weil SaveCheckBox immer aktiviert bereitgestellt wird.
                Dim goToSave As String = "0"
                ' Only an unsaved call stores the checkbox state, as "1" or "0". The load handler
                ' reads this value the next time the form opens for an unsaved call.
                If cbxSaveRecord.Checked Then
                    goToSave = "1"
                End If
                myApp.oConfiguration.SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_GoToSave", goToSave)
            End If


            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Closes without touching configuration. Note edits already written into oCall stay in
        ' place.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmNote_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' This and the following KeyUp handlers each treat Escape exactly like the Cancel button.
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub tbSubject_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbSubject.KeyUp
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cancel_Button.KeyUp
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub OK_Button_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles OK_Button.KeyUp
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub lvProtocol_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvProtocol.KeyUp
        If e.KeyCode = Keys.Escape Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub frmNote_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' Runs after the form first appears: it keeps the form above other windows, centers it
            ' on the screen and gives it focus.
            TopMost = True
            CenterToScreen()
            Call Activate()
            Call BringToFront()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Has no backing field of its own; the checkbox is the only state. The load handler sets it,
    ''' and the OK handler reads the checkbox directly.
    ''' </summary>
    Public Property GoToSaveCallData As Boolean
        Get
            ' this must be a checkbox-state, bacause the global state has been stored in registry and 
            ' will be restored in next time...
            Return cbxSaveRecord.Checked
        End Get
        Set(value As Boolean)
            cbxSaveRecord.Checked = value
        End Set
    End Property

    Private Sub btn_Find_Click(sender As Object, e As EventArgs) Handles btn_Find.Click
        Try
            ' Searches only when the call has an external number, passing it to the database
            ' search. It uses ExternalPhoneNo, not EX_ExternalPhoneNo, which the list row shows.
            If oCall.ExternalPhoneNo <> "" Then
                myApp.oDatabase.SearchNameLoop(oCall.ExternalPhoneNo, True)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)

        End Try
    End Sub
    '
    '
End Class
