Imports braraVio.Interop.DbServer
Imports System.Data

Namespace braraVio.Web
''' <summary>
''' Creates a follow-up activity in a table, prefilled from an existing record. The record is chosen
''' by property or query string, and the control shares the session's database with the other
''' controls.
''' </summary>
Public Class ctl_CreateNextActivity
    Inherits System.Web.UI.UserControl


#Region "Variablen"

    Private _server As Object
    Private _database As Database

    ''' <summary>
    ''' Stays empty unless it is set through RecordOID or the "recordoid" query parameter. The value
    ''' is not kept across postbacks.
    ''' </summary>
    Private _recordOid As String = String.Empty
    Private _activeTable As String = "Aktivitaeten"

    ''' <summary>
    ''' _subject and _type are defaults that GetOldActivity overwrites with the source record's
    ''' Betreff and Typ on the first load.
    ''' </summary>
    Private _subject As String = "test"
    Private _type As String = "E-Mail"

    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ctl_CreateNextActivity))

#End Region

#Region "Properties"

    Public Property RecordOID() As String
        Get
            Return _recordOid
        End Get
        Set(ByVal value As String)
            _recordOid = value
        End Set
    End Property

    Public Property ActiveTable() As String
        Get
            Return _activeTable
        End Get
        Set(ByVal value As String)
            _activeTable = value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(ByVal value As String)
            _subject = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' The order matters here. The database must be available before GetOldActivity reads the
    ''' source record, and that read must come before SetDefaultValues so the form shows the source
    ''' values. ApplicationExceptions and other exceptions differ only in the last flag passed to
    ''' ShowError.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'initialize the database 
        Try
            ' Session gefüllt?
            If Session("mServer") Is Nothing Then

                ' nein, neu initialisieren
                Call InitDatabase()
            Else

                ' ja, wieder auslesen
                SyncLock Session
                    _server = Session("mServer")
                    _database = CType(Session("mDatabase"), Database)
                End SyncLock
            End If

            ' On every request, including postbacks, the "table" query parameter overrides
            ' ActiveTable.
            If Not String.IsNullOrEmpty(Request.QueryString("table")) Then _activeTable = Request.QueryString("table")
            If Not Page.IsPostBack Then GetOldActivity()

            'Check for under control parameters 
            If String.IsNullOrWhiteSpace(_activeTable) Then Throw New ApplicationException(Resources.ErrorString.NoTableSelected)
            ' The record check runs only on the first load, because _recordOid is not restored on
            ' postbacks.
            If Not Page.IsPostBack AndAlso String.IsNullOrWhiteSpace(_recordOid) Then Throw New ApplicationException(Resources.ErrorString.NoRecordSelected)

            'Fill all comboboxes depending on the active table
            If Not Page.IsPostBack Then Call FillComboboxes()

            ' This has to follow FillComboboxes, because SetDefaultValues selects a cboType item
            ' by value and so needs the items bound.
            If Not Page.IsPostBack Then Call SetDefaultValues()

        Catch ex As ApplicationException
            If (_logger.IsFatalEnabled) Then _logger.Fatal("ApplicationException", ex)
            WebSupport.ShowError(ex.Message, Me.Page, False, True)
        Catch ex As Exception
            If (_logger.IsFatalEnabled) Then _logger.Fatal("Exception", ex)
            WebSupport.ShowError(ex.Message, Me.Page, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new record from the table's default record, copies the form values into it and
    ''' inserts it.
    ''' </summary>
    Protected Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Dim mDateCombined As DateTime

        Try

            With _database.Tables(_activeTable)

                'Default-Data-Record erzeugen
                .Record = .DefaultRecord

                'Felder füllen
                .Fields("Typ").Value = cboType.SelectedValue
                .Fields("Verantwortlich").Value = cboResponsible.SelectedValue
                .Fields("Betreff").Value = txtSubject.Text
                .Fields("Prioritaet").Value = cboPriority.SelectedValue

                .Fields("Datum").Value = dtDate.SelectedDate
                ' dtRuntime's hours, minutes and seconds are added to dtDate's value. If dtDate
                ' holds a date at midnight and dtRuntime shows 01:30:00, DatumBis becomes that day
                ' at 01:30:00.
                mDateCombined = CDate(dtDate.SelectedDate)
                mDateCombined = mDateCombined.AddHours(CDate(dtRuntime.SelectedDate).Hour)
                mDateCombined = mDateCombined.AddMinutes(CDate(dtRuntime.SelectedDate).Minute)
                mDateCombined = mDateCombined.AddSeconds(CDate(dtRuntime.SelectedDate).Second)
                .Fields("DatumBis").Value = mDateCombined

                .Insert()

            End With

            'Fenster schliessen und Hauptfenster refreshen
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "OkClose", "window.opener.location.href=window.opener.location.href;window.close();", True)

        Catch ex As Exception
            If (_logger.IsErrorEnabled) Then _logger.Error("Exception while saving new activity", ex)
            ' For COM errors the message is extended with the name of the field the table reports
            ' in LastSaveErrorField, when there is one. All other errors show only the generic
            ' fatal message.
            If TypeOf ex Is Runtime.InteropServices.COMException Then
                Dim tcex As Runtime.InteropServices.COMException = ex
                If Not _database.Tables(_activeTable).LastSaveErrorField Is Nothing Then
                    WebSupport.ShowError(tcex.Message & "Feld: " & _database.Tables(_activeTable).LastSaveErrorField.Name, Me.Page, False, False)
                Else
                    WebSupport.ShowError(tcex.Message, Me.Page, False, False)
                End If
            Else
                WebSupport.ShowError(Resources.ErrorString.FatalError, Me.Page, False, False)
            End If
        End Try
    End Sub

#End Region

#Region "Procedures"
    ''' <summary>
    ''' Unlike the clipboard control, this does not activate an index or move to the first record.
    ''' It only opens the database and stores it in the session.
    ''' </summary>
    Private Sub InitDatabase()
        _server = New ServerClass()

        _database = CType(_server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN"), Database)

        'Adding new Database to Session variable
        SyncLock Session
            Session("mServer") = _server
            Session("mDatabase") = _database
        End SyncLock
    End Sub

    ''' <summary>
    ''' The "recordoid" query parameter overrides RecordOID. FindOid moves the shared table to that
    ''' record, and a missing record raises an ApplicationException that Page_Load shows. Type and
    ''' Subject are set through their properties, so _type and _subject change.
    ''' </summary>
    Private Sub GetOldActivity()
        If Not String.IsNullOrEmpty(Request.QueryString("recordoid")) Then _recordOid = Request.QueryString("recordoid")
        If Not String.IsNullOrEmpty(_activeTable) AndAlso Not String.IsNullOrEmpty(_recordOid) Then
            With _database.Tables(_activeTable)
                If .FindOid(_recordOid) Then
                    Type = .Fields("Typ").Value
                    Subject = .Fields("Betreff").Value
                Else
                    Throw New ApplicationException(String.Format(Resources.ErrorString.RecordNotFound, _recordOid))
                End If
            End With
        End If
    End Sub

    Private Sub SetDefaultValues() 'Values could be gotten from database and so it's a very good way to set default values 
        Try
            ' Only the time part of dtRuntime is used later, so the default is a one-hour
            ' duration. The date part is irrelevant, and the string is parsed in the current
            ' culture.
            dtRuntime.SelectedDate = DateTime.Parse("01.01.2009 01:00:00")
            dtDate.SelectedDate = DateTime.Now
            txtSubject.Text = _subject
            ' If _type is not among the bound items, FindItemByValue finds nothing and reading
            ' Index throws. The catch then logs a warning without the exception, and the other
            ' defaults stay set.
            cboType.SelectedIndex = cboType.FindItemByValue(_type).Index
        Catch ex As Exception
            If (_logger.IsWarnEnabled) Then _logger.Warn("Exception while setting default values")
        End Try
    End Sub

    ''' <summary>
    ''' Builds three DataTables. Priority and type lookup values each get a single "value" column,
    ''' and users get "value" (login name) and "text" (display name).
    ''' </summary>
    Private Sub FillComboboxes() 'This version should load the values automatically from the database structure
        Dim DtControls As New DataTable
        Dim mDtRow As DataRow
        DtControls.Columns.Add(New DataColumn("value", GetType(String)))
        Dim DtControl As New DataTable
        DtControl.Columns.Add(New DataColumn("value", GetType(String)))
        DtControl.Columns.Add(New DataColumn("text", GetType(String)))
        Dim DtTyp As New DataTable
        DtTyp.Columns.Add(New DataColumn("value", GetType(String)))

        Dim mChoice As String
        Dim mChoiceTyp As String
        Dim mUser As User

        Try
            'Control and acivity fields
            With _database.Tables(_activeTable)
                ' Each lookup value is read as a string into one row.
                For Each mChoice In .Fields("Prioritaet").LookupValues.Value
                    mDtRow = DtControls.NewRow
                    mDtRow(0) = mChoice
                    DtControls.Rows.Add(mDtRow)
                Next

                For Each mChoiceTyp In .Fields("Typ").LookupValues.Value
                    mDtRow = DtTyp.NewRow
                    mDtRow(0) = mChoiceTyp
                    DtTyp.Rows.Add(mDtRow)
                Next
            End With

            'Users from database with conditions
            For Each mUser In _database.Users
                ' The user named DEVELOPMENT, in any letter case, is left out of the responsible
                ' list.
                If mUser.Name.ToUpper <> "DEVELOPMENT" Then
                    mDtRow = DtControl.NewRow
                    mDtRow.Item("value") = mUser.Name
                    mDtRow.Item("text") = mUser.DisplayName
                    DtControl.Rows.Add(mDtRow)
                End If
            Next

            'Filling the comboboxes 
            cboPriority.DataSource = DtControls
            cboPriority.DataBind()
            cboResponsible.DataSource = DtControl
            cboResponsible.DataBind()
            cboType.DataSource = DtTyp
            cboType.DataBind()

        Catch ex As Exception
            If (_logger.IsFatalEnabled) Then _logger.Fatal("Exception while filling comboboxes", ex)
            ' The exception is rethrown to Page_Load. Since it is not an ApplicationException, the
            ' general catch there handles it.
            Throw
        End Try
    End Sub


#End Region

End Class
End Namespace
