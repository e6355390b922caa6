Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Xml
Imports System.IO
Imports System.Web
Imports braraVio.Interop.DbServer

Namespace braraVio.Web
Partial Public Class Alarmliste
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Combined into navigation flags as "orgDbNavNoFail And Not gfDebug". While it is False, Not
    ''' False is -1, so the flag passes through unchanged. Set to True, the mask becomes 0, and
    ''' Find, Skip and FindOid get no flags at all.
    ''' </summary>
    Public gfDebug As Boolean = False
    Private mServer As Object
    Private mDatabase As Interop.DbServer.Database
    ''' <summary>
    ''' Length of the alarm-key prefix used in comparisons. The 30-character padded user name, the
    ''' 1-character done flag, 8 date digits, 2 hour digits and 2 minute digits make 43, so
    ''' character 44 is the first of the five pre-alarm digits. AlarmKeyToDate also takes its start
    ''' offset from this value: 44 - 12 = 32, where the date digits begin.
    ''' </summary>
    Public Const clAlarmKeyCompareLength As Long = 44
    ''' <summary>
    ''' Exceeded values go into the grid through ToString, and radAlarm_ItemDataBound compares
    ''' against the literal "TIME_OVER". Renaming a member changes both the text shown and the red
    ''' highlighting.
    ''' </summary>
    Private Enum TimeRelativeEnum
        TIME_OVER 'Überfällig
        TIME_NOW 'Fällig jetzt
        TIME_SOON 'Bevorstehend
    End Enum
    Public Enum cAlarmMessageMode
        ALARMS_CURRENT
        ALARMS_ALL_MANUAL
        ALARMS_ALL_AUTO
    End Enum
    ''' <summary>
    ''' Folder for the type icons, built in Page_Load from the session layout path; FillAlarmGrid
    ''' appends "&lt;Type&gt;.png" to it.
    ''' </summary>
    Private mImageListPath As String
    Private mlAlarmKeyCompareLength As Long
    ''' <summary>
    ''' One row of the alarm grid. AddAlarmMessage fills it from the current record of an alarm
    ''' table while that table is positioned on a matching index entry.
    ''' </summary>
    Private Structure AlarmMessage
        Public TableName As String
        Public DoneField As String
        Public RecordOID As String
        Public UserName As String
        Public MessageText As String
        Public MessageItemText As String
        Public ShowDateTime As Date
        Public FromUser As String
        Public Type As String
        Public Incoming As Boolean
        Public Priority As String
        Public Duration As Date
        Public Exceeded As TimeRelativeEnum
    End Structure
    ''' <summary>
    ''' Slot 0 is a placeholder. GetAlarmMessages and GetAlarmDefinitions ReDim to (0) and entries
    ''' are appended from 1, so UBound equals the number of messages.
    ''' </summary>
    Private mAlarmMessages() As AlarmMessage

    ''' <summary>
    ''' Parsed from a table property whose name starts with "alarm". It holds the table, the index
    ''' whose keys carry the alarm keys, a parser expression for the message text and a signal flag.
    ''' </summary>
    Public Structure AlarmDefinition
        Public Table As Object
        Public Index As Object
        Public MessageExp As String
        Public Signal As Boolean
    End Structure
    ''' <summary>
    ''' Same layout as mAlarmMessages: index 0 stays empty and definitions start at 1, which the
    ''' loop in GetAlarmMessages relies on.
    ''' </summary>
    Private mAlarmDefinitions() As AlarmDefinition
    Private _isGeneric As Boolean = False

    ''' <summary>
    ''' ReadTableSetting and WriteTableSetting cut property names to this many characters, so two
    ''' setting names that differ only after character 30 refer to the same property.
    ''' </summary>
    Public Const gclMaxStringLength As Integer = 30
    Private mUserName As String
    ''' <summary>
    ''' A new page instance handles each request, so this flag lasts one request. It stops a second
    ''' "show" command in the same request from registering another redirect.
    ''' </summary>
    Private redirected As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' ReBuild is reset to False on every load. The button and combo handlers run after Load
        ' and set it back to True, so ShowAlarms in PreRender rebuilds on a postback only when one
        ' of them fired.
        Me.ViewState("ReBuild") = False
        ' The session flag must exist and be True. Otherwise an error is shown and nothing more is
        ' read from the session, because the later lines need the database object stored there.
        If Session.Contents("Login") Is Nothing OrElse Not Session.Contents("Login") Then
            WebSupport.ShowError("Sie sind nicht angemeldet oder Ihre Session ist abgelaufen. Bitte melden Sie sich an!", Page, True, False)
            Return
        End If

        ' The session holds the server and database objects used across this session's requests;
        ' they are read under a lock on the session.
        SyncLock Session
            mServer = Session.Contents("mServer")
            mDatabase = CType(Session.Contents("mDatabase"), Interop.DbServer.Database)
        End SyncLock
        _isGeneric = CBool(Session("mGeneric"))

        mImageListPath = Session.Contents("mLayoutPath").ToString & "/Icons/ImageList/AktivitaetenTyp/"

        ' The user list is filled only on the first request. On postbacks the combo keeps its
        ' items and selection from its own state, which ShowAlarms and NeedDataSource read.
        If Not Page.IsPostBack Then
            ddlUser.Items.Clear()
            Dim user As Object
            For Each user In mDatabase.Users
                If user.Name.ToString() <> "DEVELOPMENT" Then
                    ddlUser.Items.Add(New Telerik.Web.UI.RadComboBoxItem(user.Name.ToString(), user.Name.ToString()))
                End If
            Next

            Try
                ' If no item matches the current user, setting Selected throws, and the Catch
                ' leaves the combo's default selection in place.
                Me.ddlUser.FindItemByValue(mDatabase.Users.CurrentUser.Name).Selected = True
            Catch ex As Exception
                'If the current user is not in the list, just leave default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs from PreRender. On the first request the alarm user is the logged-in user; on postbacks
    ''' it is the combo selection. The lists are rebuilt only on the first request or when an event
    ''' handler set ReBuild in this request, and any exception is swallowed, leaving the grid
    ''' unchanged.
    ''' </summary>
    Private Sub ShowAlarms()
        Try
            Dim user As String = mDatabase.Users.CurrentUser.Name.ToString()

            If Page.IsPostBack Then user = ddlUser.SelectedValue

            If Not Page.IsPostBack Or Me.ViewState("ReBuild") Then
                btnUpdate.Visible = True
                If GetAlarmDefinitions() Then
                    'GetAlarmMessages kann auch 0 zurückgeben...
                    'Wenn keine offenen, sind auch 0 zu erwarten
                    If GetAlarmMessages(user) > 0 Then
                        ' UBound serves as the count because slot 0 of mAlarmMessages is empty;
                        ' with three messages UBound is 3.
                        FillAlarmGrid(UBound(mAlarmMessages))
                        lblAlarmsCount.Text = UBound(mAlarmMessages).ToString()
                    Else
                        ' With no messages the grid gets an empty table and the refresh button is
                        ' hidden.
                        FillAlarmGrid(0)
                        lblAlarmsCount.Text = "0"
                        btnUpdate.Visible = False
                    End If
                End If
            End If
        Catch ex As Exception
            'Lassen wir erstmal so
        End Try
    End Sub

    ''' <summary>
    ''' Builds a DataTable of strings from mAlarmMessages and hands it to radAlarm as its data
    ''' source. iCount only decides whether the messages are read at all; the loop always runs from
    ''' 1 to UBound.
    ''' </summary>
    Private Sub FillAlarmGrid(Optional ByVal iCount As Integer = 0)
        Dim Vds As New Data.DataSet()
        Dim Vdt As Data.DataTable
        Dim Vdv As New Data.DataView()
        Dim Vdr As Data.DataRow
        Dim ImgFile As String
        Dim i As Integer

        Vdt = New Data.DataTable

        'Definition der Felder im Grid
        Vdt.Columns.Add(New Data.DataColumn("RecordOID", GetType(String)))
        ' Column positions 0 to 8 must match the Vdr.Item indices set below. RecordOID, TableName
        ' and Exceeded are also read back by the grid handlers through GetDataKeyValue.
        Vdt.Columns.Add(New Data.DataColumn("Termin", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Prio", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Betrifft", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Beschreibung", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Dauer", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Von", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("Exceeded", GetType(String)))
        Vdt.Columns.Add(New Data.DataColumn("TableName", GetType(String)))

        If iCount > 0 Then
            For i = 1 To UBound(mAlarmMessages)
                With mAlarmMessages(i)
                    Vdr = Vdt.NewRow
                    'Bei Alarmen bestimmen wir das Icon in Abhängigkeit zu Typ!!!
                    ImgFile = mImageListPath & .Type & ".png"

                    Vdr.Item(0) = .RecordOID
                    ' An unset Date converts to OA date 0 and gets the "<Kein Termin>" placeholder
                    ' instead of a formatted date.
                    If mAlarmMessages(i).ShowDateTime.ToOADate = 0 Then
                        Vdr.Item(1) = "<Kein Termin>"
                    Else
                        Vdr.Item(1) = Format(mAlarmMessages(i).ShowDateTime, "Short Date")
                    End If
                    Vdr.Item(2) = .Priority

                    Vdr.Item(3) = .MessageText
                    Vdr.Item(4) = .MessageItemText
                    ' Duration is a Date, so "mm:ss" shows only its minutes and seconds and drops
                    ' any hours; 1:05:30 shows as "05:30".
                    Vdr.Item(5) = .Duration.ToString("mm:ss")
                    Vdr.Item(6) = .FromUser
                    Vdr.Item(7) = .Exceeded.ToString
                    Vdr.Item(8) = .TableName

                    ' A row missing either the message text or the item text is skipped, so the
                    ' grid can show fewer rows than lblAlarmsCount reports.
                    If Not String.IsNullOrEmpty(.MessageText) AndAlso Not String.IsNullOrEmpty(.MessageItemText) Then
                        Vdt.Rows.Add(Vdr)
                    End If

                End With
            Next i
        End If
        Me.radAlarm.DataSource = Vdt
    End Sub

    ''' <summary>
    ''' Takes the 17 characters starting at position 32 of a key built by AlarmKey: yyyyMMdd, HH, mm
    ''' and the five pre-alarm digits. The result is built from the date digits alone, so it always
    ''' carries a time of midnight.
    ''' </summary>
    Public Function AlarmKeyToDate(ByVal sAlarmKeyValue As String) As Date
        Dim dDate As Date
        Dim dTime As Date
        Dim dSeconds As Double
        Dim sAlarmKey As String

        sAlarmKey = Mid(sAlarmKeyValue, clAlarmKeyCompareLength - 12, 17)

        'Jahr Monat Tag
        dDate = DateSerial(Val(Left(sAlarmKey, 4)), Val(Mid(sAlarmKey, 5, 2)), Val(Mid(sAlarmKey, 7, 2)))

        'Zeit - ohne Sekunden
        dTime = TimeSerial(Val(Mid(sAlarmKey, 9, 2)), Val(Mid(sAlarmKey, 11, 2)), 0)

        'obwohl Sekunden nicht verwendet werden, ausgelesen
        'Sekunden - 5 Stellen - um keine Zahlen weiter vorne zu vergessen
        dSeconds = Val(Mid(sAlarmKey, 13, 5))

        AlarmKeyToDate = dDate
    End Function

    Public Function StrZero(ByVal pNum As Integer, ByVal pLength As Integer, Optional ByVal pNullChar As String = "0") As String
        ' Str$ puts a leading space before non-negative numbers, which LTrim$ removes. The fill
        ' characters are then prefixed and the rightmost pLength characters kept, so StrZero(7, 2)
        ' gives "07" and StrZero(123, 2) gives "23".
        StrZero = Right$(StrDup(pLength, pNullChar) & LTrim$(Str$(pNum)), pLength)
    End Function

    ''' <summary>
    ''' Appends one message for the record the definition's table currently points at;
    ''' GetAlarmMessages positions the table on each matching index entry before calling it.
    ''' </summary>
    Private Sub AddAlarmMessage(ByVal pAlarmDef As AlarmDefinition)
        Dim n As Integer
        Dim nCount As Long
        Dim sActTable As String

        n = UBound(mAlarmMessages) + 1
        ReDim Preserve mAlarmMessages(n)

        With mAlarmMessages(n)
            'Hier Message aufbauen
            .MessageText = mDatabase.Parser.CreateRequest(pAlarmDef.MessageExp).Evaluate
            .MessageItemText = GetItem(pAlarmDef.Table)

            'Sonstige Styles aufbauen
            On Error Resume Next
            sActTable = pAlarmDef.Table.Name
            .FromUser = mDatabase.Parser.CreateRequest(sActTable & "->AngelegtDurch").Evaluate
            .Type = mDatabase.Parser.CreateRequest(sActTable & "->Typ").Evaluate
            .Incoming = mDatabase.Parser.CreateRequest(sActTable & "->Eingang").Evaluate
            .Duration = mDatabase.Parser.CreateRequest(sActTable & "->Dauer").Evaluate
            ' Only the first character of the priority is kept, and an empty or blank value
            ' becomes "D".
            .Priority = Left(mDatabase.Parser.CreateRequest(sActTable & "->Prioritaet").Evaluate, 1)
            If Len(LTrim$(.Priority)) = 0 Then
                .Priority = "D"    'Default
            End If
            On Error GoTo 0

            ' The date comes from the current index key, not from a field, so it is what AlarmKey
            ' encoded, already shifted by any pre-alarm minutes. Below, the minute difference to
            ' Now sets Exceeded: 0 or less gives TIME_NOW, while a date 90 minutes before now
            ' gives 90 and TIME_OVER.
            .ShowDateTime = AlarmKeyToDate(pAlarmDef.Index.CurrentValue)
            .TableName = pAlarmDef.Table.Name
            .RecordOID = pAlarmDef.Table.RecordOid
            'Zeitparameter aufbauen
            nCount = DateDiff("n", .ShowDateTime, Now)
            'Zeit abgelaufen, ist fällig
            If nCount <= 0 Then
                'Aktuelle Meldung (= Fällig jetzt)
                .Exceeded = TimeRelativeEnum.TIME_NOW
            Else
                'Alte Meldung ( = Überfällig)
                .Exceeded = TimeRelativeEnum.TIME_OVER
            End If
            'ende zeitparameter

            'Erledigt-Feld bestimmen
            .DoneField = GetDoneField(pAlarmDef)
        End With
    End Sub

    ''' <summary>
    ''' Returns display text for the current record of pTable. It uses the table's "ItemExpression"
    ''' property if set, otherwise the first field, evaluated with the parser reached through
    ''' pTable.Parent.Parent. Errors outside the guarded evaluation write their message to the
    ''' response and end it.
    ''' </summary>
    Public Function GetItem(ByVal pTable As Object) As String
        Dim sItem As String
        Dim Result As String
        On Error GoTo DoError

        'ItemExpression-Eigenschaft auslesen
        sItem = ReadTableSetting(pTable, "ItemExpression")

        ' The default expression is "<table>->" plus the name of field 0; a table "X" whose first
        ' field is "Name" gives "X->Name".
        If sItem = "" Then
            'Default-Belegung mit dem 1. Feld der Tabelle
            sItem = pTable.Name & "->" & pTable.Fields(0).Name
        End If

        ' Errors from this evaluation do not jump to DoError.
        On Error Resume Next
        Result = pTable.Parent.Parent.Parser.CreateRequest(sItem).Evaluate
        On Error GoTo DoError

        If Err.Number Then
            sItem = pTable.Name & "->" & pTable.Fields(0).Name
            Result = pTable.Parent.Parent.Parser.CreateRequest(sItem).Evaluate
            Err.Clear()
        End If

        GetItem = Result
        Exit Function

' Response.End stops the whole request, so nothing further of the page is rendered after an error
' here.
DoError:
        Response.Write("GetItem: " & Err.Description & "<br />" & Err.Source)
        Response.End()
    End Function

    ''' <summary>
    ''' Finds the field that marks an alarm as done. It first tries a table setting
    ''' "DoneField_&lt;index name&gt;", accepted if the parser passes
    ''' "&lt;table&gt;-&gt;&lt;field&gt;". Next it tries the second comma-separated part of the
    ''' index expression, cut to the text after "-&gt;" and kept only if FieldExists accepts it. If
    ''' neither yields a field, it returns "".
    ''' </summary>
    Private Function GetDoneField(ByVal pAlarmDef As AlarmDefinition) As String
        Dim sDoneField As String
        Dim nIdx As Long
        Dim sExp As String
        Dim sParts() As String

        'Voreinstellung, Feld ist nicht gefüllt
        GetDoneField = ""

        'Das Erledigt-Feld wird als Property in der Form DoneField_<Indexname> abgelegt
        sDoneField = ReadTableSetting(pAlarmDef.Table.Name.ToString(), "DoneField_" & pAlarmDef.Index.Name.ToString(), "")

        If sDoneField <> "" Then
            With mDatabase.Parser
                If .CheckExpression(pAlarmDef.Table.Name.ToString() & "->" & sDoneField) Then
                    GetDoneField = sDoneField
                    Exit Function
                End If
            End With
        End If

        ' For example, the index expression "T->User,T->Done,T->Date" splits into three parts, and
        ' the second, "T->Done", becomes "Done". Everything after the first "->" is kept, so
        ' trailing characters stay in the name.
        sExp = pAlarmDef.Index.ParserRequest.Expression
        nIdx = InStr(sExp, ",")
        If nIdx > 0 Then
            sParts = Split(sExp, ",")
            Try
                sDoneField = sParts(1)
            Catch ex As Exception
                sDoneField = ""
            End Try
            nIdx = InStr(sDoneField, "->")
            If nIdx > 0 Then
                sDoneField = Mid$(sDoneField, nIdx + 2)    'Gleich mal von Verschmutzung befreien
                If FieldExists(pAlarmDef.Table, sDoneField) Then
                    GetDoneField = sDoneField
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks in pTable.Properties for the name psSetting, cut to gclMaxStringLength, and returns
    ''' its value. Any exception while enumerating, such as an object without Properties, is
    ''' swallowed and treated as not found. In that case a non-empty default is passed to
    ''' WriteTableSetting and returned.
    ''' </summary>
    Public Function ReadTableSetting(ByVal pTable As Object, ByVal psSetting As String, Optional ByVal psDefault As String = "") As String
        Dim sSetting As String
        Dim myProperty As Object

        sSetting = Left$(psSetting, gclMaxStringLength)
        Try
            For Each myProperty In pTable.Properties
                If myProperty.Name = sSetting Then
                    'Gefunden
                    ReadTableSetting = myProperty.Value
                    Exit Function
                End If
            Next
        Catch ex As Exception
        End Try

        'Wenn nicht gefunden, Default auch als Property anlegen
        If Len(psDefault) > 0 Then
            WriteTableSetting(pTable, sSetting, psDefault)
        End If
        ReadTableSetting = psDefault
    End Function

    ''' <summary>
    ''' Cuts the name to the same length as ReadTableSetting so names match on both sides. Errors
    ''' write to the response and end it.
    ''' </summary>
    Public Sub WriteTableSetting(ByVal pTable As Object, ByVal psSetting As String, ByVal psValue As String)
        Dim sSetting As String
        On Error GoTo DoError

        sSetting = Left$(psSetting, gclMaxStringLength)
        Exit Sub

DoError:
        Response.Write("WriteTableSetting: " & Err.Description & "<br />" & Err.Source)
        Response.End()
    End Sub


    ''' <summary>
    ''' Looks the field up with errors suppressed. Only the specific error number checked below
    ''' yields False; any other error, or none, yields True. Err.Number is reset so the caller does
    ''' not inherit the error.
    ''' </summary>
    Public Function FieldExists(ByVal pTable As Object, ByVal psFieldName As String) As Boolean
        Dim CheckVariant As Object

        On Error Resume Next
        CheckVariant = pTable.Fields(psFieldName)
        If Err.Number = (-2147217344) Then
            FieldExists = False
        Else
            FieldExists = True
        End If
        Err.Number = 0
    End Function

    ''' <summary>
    ''' Builds the fixed-width key: the user name upper-cased and padded or cut to 30, "1" or "0"
    ''' for done, the alarm time as yyyyMMdd, HH and mm, and the pre-alarm minutes as five digits,
    ''' 48 characters in all. The time moves earlier by the pre-alarm minutes: 10:00 with 15 gives
    ''' 0945 and the suffix 00015. Because every part has a fixed width, string comparison orders
    ''' keys by user, then done flag, then time.
    ''' </summary>
    Public Function AlarmKey(ByVal psUserName As String, ByVal pbDone As Boolean, ByVal pdDate As Date, Optional ByVal plPreAlarmMinutes As Integer = 0) As String
        Dim dRealDate As Date

        'Wenn schon mehrminütiges Vorweg-Alarm, neues Datum berechnen.
        dRealDate = DateAdd("n", -plPreAlarmMinutes, pdDate)

        AlarmKey = PadRight((UCase$(psUserName)), 30) & IIf(pbDone, "1", "0") & Format(dRealDate, "yyyyMMdd") & StrZero(Hour(dRealDate), 2, "0") & StrZero(Minute(dRealDate), 2, "0") & StrZero(plPreAlarmMinutes, 5, "0")
    End Function

    Public Function PadRight(ByVal sText As String, ByVal nLänge As Long) As String
        ' Appends nLänge spaces and keeps the first nLänge characters, so "AB" with 4 gives "AB  "
        ' and longer text is cut.
        PadRight = Left$(sText & Space(nLänge), nLänge)
    End Function

    ''' <summary>
    ''' Collects one user's open alarms that are due up to now, across all definitions, and returns
    ''' how many were added. For each definition it switches the table to the alarm index and seeks
    ''' the user. It then walks forward while the key prefix is at or before the current-time
    ''' prefix, and afterwards restores the master position and the original index. On an unhandled
    ''' error it writes the message, returns 0 and ends the response.
    ''' </summary>
    Private Function GetAlarmMessages(Optional ByVal UserName As String = "") As Long
        On Error GoTo DoError
        Dim dAlarmDate As Date
        Dim i As Integer
        Dim lCount As Long = 0
        Dim sSuche As String
        Dim oOrgIndex As Interop.DbServer.Index
        Dim sMasterOid As String
        Dim oActualTable, oMasterTable As Interop.DbServer.Table

        'Alle Alarm-Meldungen löschen
        ReDim mAlarmMessages(0)

        With mDatabase
            'Aktuellen User aufbauen
            If UserName = "" Then
                ' An empty name means the logged-in user. Keys store names upper-cased, so the
                ' name is upper-cased either way.
                mUserName = UCase$(.Users.CurrentUser.Name.ToString())
            Else
                mUserName = UCase(UserName)
            End If

            'All current alarm messages
            dAlarmDate = Now()

            'Table mit Index bestimmen
            For i = 1 To UBound(mAlarmDefinitions)
                ' The loop starts at 1 because slot 0 of mAlarmDefinitions is empty.
                oActualTable = mAlarmDefinitions(i).Table
                ' The active index is saved so it can be restored after the scan changes it.
                oOrgIndex = oActualTable.Indexes.ActiveIndex

                ' Follows ActiveMaster links until a table has a record OID or the chain ends. The
                ' OID is remembered so that table can be put back on its record after the scan.
                oMasterTable = oActualTable
                sMasterOid = ""
                Do Until sMasterOid <> "" Or oMasterTable Is Nothing
                    sMasterOid = oMasterTable.RecordOid
                    If sMasterOid = "" Then
                        oMasterTable = oMasterTable.ActiveMaster
                    End If
                Loop

                On Error Resume Next
                ' If the alarm index cannot be activated, this definition is skipped and the count
                ' is unchanged.
                oActualTable.Indexes.SetActiveIndex(mAlarmDefinitions(i).Index.Name)
                If Err.Number Then
                    'Fehler handhaben, springe zur nächsten Tabelle
                    Err.Clear()
                Else
                    mlAlarmKeyCompareLength = clAlarmKeyCompareLength

                    'Richtigen Teil aus aktuellen Alarm-Key generieren
                    'Nicht den richtigen Alarm mit done = true aufnehmen..
                    sSuche = Left$(AlarmKey(mUserName, False, dAlarmDate), mlAlarmKeyCompareLength)
                    'Erste Alarm-Meldung suchen
                    If oActualTable.Find(mUserName, OrgDbNavEnum.orgDbNavNoFail And Not gfDebug) Then
                        On Error Resume Next

                        ' Fixed-width keys make string comparison chronological. Entries with done
                        ' flag "1", later times or a following user name exceed the bound and end
                        ' the loop, as does Eof. An entry of the same user one hour earlier
                        ' compares smaller and is added.
                        Do While Left$(mAlarmDefinitions(i).Index.CurrentValue, mlAlarmKeyCompareLength) <= sSuche And Not oActualTable.Eof
                            'Alarm-Key vor aktueller Zeit, also anzeigen
                            AddAlarmMessage(mAlarmDefinitions(i))
                            lCount = lCount + 1
                            'Ohne fail ansteuern, sonst habe ich bei Fehler den Cursor verloren.
                            oActualTable.Skip(1, OrgDbNavEnum.orgDbNavNoFail And Not gfDebug)
                        Loop
                    End If
                    On Error GoTo DoError

                    If Not oMasterTable Is Nothing Then
                        ' Puts the master table back on the record it had before the scan moved
                        ' the detail table.
                        oMasterTable.FindOid(sMasterOid, OrgDbNavEnum.orgDbNavNoFail And Not gfDebug)
                    End If

                    'Aktuellen Index wiederherstellen
                    On Error Resume Next
                    ' Restores the previously active index, ignoring errors.
                    oActualTable.Indexes.SetActiveIndex(oOrgIndex)
                    On Error GoTo DoError
                End If
            Next i

        End With
Done:
        GetAlarmMessages = lCount
        Exit Function
DoError:
        GetAlarmMessages = 0
        Response.Write("GetAlarmMessages: " & Err.Description & "<br />" & Err.Source)
        Response.End()

    End Function

    ''' <summary>
    ''' Rebuilds mAlarmDefinitions from the properties of every readable table whose name starts
    ''' with "alarm" in any case and whose value is non-empty, and empties mAlarmMessages. Returns
    ''' True when at least one such property was found, whether or not its text parsed.
    ''' </summary>
    Private Function GetAlarmDefinitions() As Boolean
        Dim bOk As Boolean
        Dim oTable As Object
        Dim oProp As Object
        Dim sVal As String
        Dim aSampleAlarmDefs() As String

        bOk = False

        ReDim mAlarmDefinitions(0)
        ReDim mAlarmMessages(0)
        For Each oTable In mDatabase.Tables


            If oTable.CanRead Then

                For Each oProp In oTable.Properties
                    If LCase$(Left$(oProp.Name, 5)) = "alarm" Then
                        sVal = oProp.Value
                        If Len(sVal) > 0 Then
                            bOk = True
                            ' Each property value is passed on its own as a one-element array.
                            ReDim Preserve aSampleAlarmDefs(0)
                            aSampleAlarmDefs(0) = sVal
                            AddAlarmDefinitions(oTable, mAlarmDefinitions, aSampleAlarmDefs)
                        End If
                    End If
                Next oProp
            End If

        Next oTable

        GetAlarmDefinitions = bOk
    End Function

    ''' <summary>
    ''' Appends one definition per string after the existing entries. ReDim Preserve creates a new
    ''' array, so the ByVal parameter no longer refers to the caller's array. The assignment to
    ''' mAlarmDefinitions inside the loop is what keeps the appended entries.
    ''' </summary>
    Private Sub AddAlarmDefinitions(ByVal pTable As Object, ByVal aSampleAlarmDefs() As AlarmDefinition, ByVal aAlarmDefStrings() As String)
        Dim sing As AlarmDefinition
        Dim nADefCount As Integer
        Dim i As Integer

        sing = Nothing

        nADefCount = UBound(aSampleAlarmDefs)
        For i = 0 To UBound(aAlarmDefStrings)
            sing = StringToAlarmDef(pTable, aAlarmDefStrings(i))

            nADefCount = nADefCount + 1
            ReDim Preserve aSampleAlarmDefs(nADefCount)
            aSampleAlarmDefs(nADefCount) = sing
            mAlarmDefinitions = aSampleAlarmDefs
        Next
    End Sub

    ''' <summary>
    ''' Splits the tab-separated text into an index name, a message expression and a signal flag,
    ''' and looks up the index on pTable. An empty string returns a default AlarmDefinition. So does
    ''' any error, such as fewer than three parts, an unknown index or a flag not convertible to
    ''' Boolean.
    ''' </summary>
    Public Function StringToAlarmDef(ByVal pTable As Object, ByVal psAlarmDefString As String) As AlarmDefinition
        Dim asParts() As String
        Dim sngSample As AlarmDefinition

        On Error GoTo DoError
        If Len(psAlarmDefString) = 0 Then
            GoTo Done
        End If

        asParts = Split(psAlarmDefString, "" & vbTab & "")

        sngSample.Table = pTable
        sngSample.Index = pTable.Indexes(asParts(0))
        sngSample.MessageExp = asParts(1)
        sngSample.Signal = IIf(asParts(2), True, False)

Done:
        StringToAlarmDef = sngSample
        Exit Function
DoError:
    End Function

    Protected Sub ddlUser_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlUser.SelectedIndexChanged
        ' Setting ReBuild before Rebind lets ShowAlarms in PreRender rebuild for the newly
        ' selected user; Rebind raises NeedDataSource.
        Me.ViewState("ReBuild") = True
        Me.radAlarm.Rebind()
    End Sub

    Protected Sub btnUpdate_Click(sender As Object, e As System.EventArgs) Handles btnUpdate.Click
        ' Same pattern as the combo handler: forces a rebuild for the selected user.
        Me.ViewState("ReBuild") = True
        Me.radAlarm.Rebind()
    End Sub

    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after all postback events, so ReBuild already reflects any button or
        ' combo event in this request.
        ShowAlarms()
    End Sub

    ''' <summary>
    ''' "mark" sets the record's "Erledigt" field to True. "show" sends the browser to a workspace
    ''' for the record.
    ''' </summary>
    Private Sub radAlarm_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles radAlarm.ItemCommand
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Select Case e.CommandName
                Case "mark"
                    Try
                        ' Any exception in this block, not only a missing field, produces the same
                        ' message.
                        Dim t As Interop.DbServer.Table = mDatabase.Tables(item.GetDataKeyValue("TableName"))
                        If t.CanWrite Then
                            Dim recordOID As String = CStr(item.GetDataKeyValue("RecordOID"))
                            ' If the table is not writable, the record is not found or the field
                            ' is read-only, nothing is written and the grid is still rebound.
                            If t.FindOid(recordOID) Then
                                If t.Fields("Erledigt").CanWrite Then
                                    t.Fields("Erledigt").Value = True
                                    t.Write()
                                End If
                            End If
                        End If

                        radAlarm.Rebind()
                    Catch ex As Exception
                        WebSupport.ShowError("Das Feld ""Erledigt"" wurde nicht in der Tabelle """ & item.GetDataKeyValue("TableName") & """ gefunden!", Page, False, False)
                    End Try

                Case "show"
                    If redirected Then Exit Sub

                    Dim tableName As String = CStr(item.GetDataKeyValue("TableName"))
                    Dim activityRecordOid As String = CStr(item.GetDataKeyValue("RecordOID"))
                    Dim activityFoundRecordOid As String = String.Empty

                    ' The paths to TableLayouts and config.xml are built from the session layout
                    ' path.
                    Dim httpBase As String = System.Convert.ToString(Session.Contents("mLayoutPath"))

                    Dim tableLayoutsRoot As String = Path.Combine(httpBase, "TableLayouts")
                    Dim configXmlPath As String = Path.Combine(httpBase, "config.xml")
                    Dim tabLayoutDir As DirectoryInfo = New DirectoryInfo(tableLayoutsRoot)

                    ' In generic mode every XML file in TableLayouts whose root TableName
                    ' attribute equals the row's table supplies a TableLayout name. config.xml is
                    ' then streamed for a WorkSpaceColumnFrame with that layout and table.
                    If _isGeneric Then
                        For Each fl As FileInfo In tabLayoutDir.GetFiles()
                            If Right(fl.Name, 3).ToLower() = "xml" Then
                                Dim doc As New XmlDocument()
                                doc.XmlResolver = Nothing
                                doc.Load(fl.FullName)
                                If doc.DocumentElement.Attributes("TableName").Value.ToString() = tableName Then
                                    Dim tableLayout = doc.DocumentElement.Attributes("TableLayout").Value.ToString()
                                    Using reader As New XmlTextReader(configXmlPath)
                                    reader.XmlResolver = Nothing
                                    Dim root = reader
                                    Dim currentWorkspaceGroupName As String = ""
                                    Dim currentWorkspaceName As String = ""
                                    ' The last WorkSpaceGroup and WorkSpace names read are kept,
                                    ' so a matching frame is attributed to the group and workspace
                                    ' read before it.
                                    While root.Read()
                                        Select Case root.NodeType
                                            Case XmlNodeType.Element
                                                If root.Name = "WorkSpaceGroup" AndAlso root.MoveToAttribute("Name") Then
                                                    currentWorkspaceGroupName = root.Value
                                                End If
                                                If root.Name = "WorkSpace" AndAlso root.MoveToAttribute("Name") Then
                                                    currentWorkspaceName = root.Value
                                                End If

                                                If root.Name = "WorkSpaceColumnFrame" Then
                                                    If root.MoveToAttribute("TableLayout") AndAlso root.Value = tableLayout Then
                                                        If root.MoveToAttribute("Table") AndAlso root.Value = tableName Then
                                                            ' The table is moved to the record. If the OID is
                                                            ' not found, the read of config.xml stops and the
                                                            ' next layout file is tried.
                                                            Dim tab As Object = mDatabase.Tables(CType(tableName, Object))
                                                            tab.Indexes.ActivateDefault()
                                                            tab.GoTop()
                                                            If Not tab.FindOid(activityRecordOid) Then
                                                                Exit While
                                                            End If

                                                            ' The target URL is derived from the current request
                                                            ' URL by replacing the plugin path. If the URL does
                                                            ' not contain "Library/Plugin/Alarm.aspx", Replace
                                                            ' leaves it unchanged.
                                                            Dim address As String = Request.Url.AbsoluteUri.Replace("Library/Plugin/Alarm.aspx", "generateFrames.aspx?WorkspaceGroup=" & currentWorkspaceGroupName & "&Layout=" & currentWorkspaceName)
                                                            ' The script sets the top window's location;
                                                            ' JavaScriptStringEncode escapes the address for the
                                                            ' single-quoted string.
                                                            ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "ShowAlarm", "top.location.href='" + HttpUtility.JavaScriptStringEncode(address) + "';", True)
                                                            redirected = True
                                                            Return
                                                        End If
                                                    End If
                                                End If

                                                Exit Select
                                        End Select

                                    End While
                                    End Using
                                End If

                            End If
                        Next
                    Else
                        ' Non-generic mode always uses the table "Aktivitaeten" and the fixed
                        ' Kontakte/Vorgaenge workspace, whatever table the row names.
                        Dim tab As Interop.DbServer.Table
                        tab = mDatabase.Tables.Item("Aktivitaeten")
                        tab.Indexes.ActivateDefault()

                        tab.GoTop()

                        If tab.FindOid(activityRecordOid) Then
                            Dim address2 As String = Request.Url.AbsoluteUri.Replace("Library/Plugin/Alarm.aspx", "generateFrames.aspx?WorkspaceGroup=Kontakte&Layout=Vorgaenge")
                            If Not Me.Page.ClientScript.IsStartupScriptRegistered("ShowAlarm") Then
                                ' The startup script moves the opener's top window and closes this
                                ' window; the check keeps it to one registration per page.
                                Me.Page.ClientScript.RegisterStartupScript(Me.[GetType](), "ShowAlarm", "<script language=""JavaScript"">opener.top.location.href = '" + HttpUtility.JavaScriptStringEncode(address2) + "'; self.close();</script>")
                            End If
                        End If
                    End If
            End Select
        End If
    End Sub

    Private Sub radAlarm_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles radAlarm.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)
            Dim Exceeded As String = CStr(item.GetDataKeyValue("Exceeded"))
            ' Only rows whose Exceeded text is "TIME_OVER" are drawn in red.
            If Exceeded = "TIME_OVER" Then
                item.ForeColor = Drawing.Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid raises this whenever it needs data, including on Rebind. It always rebuilds
    ''' definitions and messages for the combo's selected user, regardless of ReBuild.
    ''' </summary>
    Private Sub radAlarm_NeedDataSource(source As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles radAlarm.NeedDataSource
        If GetAlarmDefinitions() Then
            Dim user As String = ddlUser.SelectedItem.Value
            If GetAlarmMessages(user) > 0 Then
                FillAlarmGrid(UBound(mAlarmMessages))
                lblAlarmsCount.Text = UBound(mAlarmMessages).ToString()
            Else
                FillAlarmGrid(0)
                lblAlarmsCount.Text = "0"
                btnUpdate.Visible = False
            End If
        End If
    End Sub
End Class
End Namespace
