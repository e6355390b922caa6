' Shows the user mark expressions of one database table in two list boxes and applies the chosen
' one. On each load the control takes the server and database objects from the session when
' "mServer" is set, and otherwise opens the database itself and stores both in the session. The
' lists are built only on the first request. On a postback the event handlers run after Page_Load,
' so they depend on _database having been set there. Picking an entry shows its expression text,
' and the OK button runs that expression's Mark on the table.
Imports braraVio.Interop.DbServer
Imports System.Data
Imports Telerik.Web.UI
Imports log4net

Namespace braraVio.Web
Partial Class ctl_MarkAssistent
    Inherits System.Web.UI.UserControl

    Private Shared _logger As ILog = _
     LogManager.GetLogger(GetType(ctl_MarkAssistent))
    ''' <summary>
    ''' Set again in every Page_Load, either from the session or by InitDatabase. The click handlers
    ''' read _database without checking it for Nothing.
    ''' </summary>
    Private _server As Object
    Private _database As Database

    Private _tableName As String
    Public Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(ByVal value As String)
            _tableName = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Session("mServer") IsNot Nothing Then
                _server = WebSupport.GetBraravioServerObject()
                _database = WebSupport.GetBraravioDatabaseObject()
            Else
                InitDatabase()
            End If
            ' Falls back to "Adressen" only when the host page did not set TableName.
            If String.IsNullOrEmpty(_tableName) Then
                _tableName = "Adressen"
            End If

            FillFirstRun()
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception", ex)
            WebSupport.ShowError(ex.Message, Page, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' On a postback the lists are not rebuilt, so the event handlers see the items that were bound
    ''' on the first request.
    ''' </summary>
    Private Sub FillFirstRun()
        If Not Page.IsPostBack Then
            LoadMarkExpression(TableName)
        End If
    End Sub

    Private Sub LoadMarkExpression(ByVal tblName As String)
        If Page.IsPostBack Then
            Return
        End If

        ' Durchlauf aller Kategorie Titel und Kategorie Abfragen der Datenbank
        Dim dt As New DataTable()
        ' Title is the text that is shown, Prq is the parser expression, and Id is the
        ' expression's ItemIndex. Keeping the index lets btnOk_Click look the expression up again
        ' in UserMarkExpressions.
        dt.Columns.Add(New DataColumn("Title", GetType(String)))
        dt.Columns.Add(New DataColumn("Prq", GetType(String)))
        dt.Columns.Add(New DataColumn("Id", GetType(Integer)))
        Dim dr As DataRow

        Try
            Dim table As Table
            table = _database.Tables(tblName)
            For Each mark As UserMarkExpression In table.UserMarkExpressions
                ' Entries whose title begins with "MRU" are left out of both lists. The check is
                ' case-sensitive.
                If mark.Title.StartsWith("MRU") Then
                    Continue For
                End If
                dr = dt.NewRow
                dr("Id") = mark.ItemIndex
                ' When a TitlePrq exists, its evaluated result is used as the title. Otherwise the
                ' stored Title is used as it is.
                If mark.TitlePrq IsNot Nothing Then
                    dr("Title") = mark.TitlePrq.Evaluate(OrgDbFieldEvalModesEnum.OrgDbEvalModeInternal).ToString
                Else
                    dr("Title") = mark.Title
                End If
                dr("Prq") = mark.ParserRequest.Expression
                dt.Rows.Add(dr)
            Next
            table = Nothing

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception", ex)
            dt.Rows.Clear()
            WebSupport.ShowError(ex.Message, Page, False, False)
        Finally
            ' Binding in Finally means both lists are bound even if reading the marks fails; they
            ' are then left empty.
            lbMarks.DataSource = dt
            lbMarks.DataBind()

            lbMarksCombined.DataSource = dt
            lbMarksCombined.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' After this runs, the session holds "mServer", so later loads in the same session take the
    ''' WebSupport branch and do not open the database again.
    ''' </summary>
    Private Sub InitDatabase()
        _server = New Server
        _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", OrgDbOpenEnum.OrgDbOpenDefault)

        ' Locking on the session object serializes these two writes with any other code that locks
        ' on the same object.
        SyncLock Session
            Session("mServer") = _server
            Session("mDatabase") = _database
        End SyncLock
    End Sub

    ''' <summary>
    ''' Copies the selected item's value into txtMarkCondition, so the user can see the expression
    ''' before applying it.
    ''' </summary>
    Private Sub lbMarks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbMarks.SelectedIndexChanged
        Dim expr As String
        expr = lbMarks.SelectedItem.Value
        txtMarkCondition.Text = expr
    End Sub

    Private Sub btnOkCombined_Click(sender As Object, e As EventArgs) Handles btnOkCombined.Click
        Dim table As Table
        table = _database.Tables(TableName)

        For Each item As RadListBoxItem In lbMarksCombined.CheckedItems

        Next
        table = Nothing
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim table As Table
        table = _database.Tables(TableName)
        Dim value As Integer
        ' With no entry selected, the handler returns and nothing is marked.
        If lbMarks.SelectedItem Is Nothing Then
            Return
        End If
        value = lbMarks.SelectedItem.DataKey
        Dim mark As braraVio.Interop.DbServer.UserMarkExpression = table.UserMarkExpressions(value)
        Dim mrksCount As Integer
        ' Marks records, starting from the first navigation position. mrksCount is passed in to
        ' receive the mark count.
        mark.Mark(OrgDbNavEnum.OrgDbNavFirst, mrksCount)

        table = Nothing
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

    End Sub


End Class
End Namespace
