Imports braraVio.Tools
Imports braraVio.Interop.DbServer
Imports log4net
Imports braraVio.calendar.service.model
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace braraVio.Web
''' <summary>
''' Hosts an expression editor: on the first request it fills a tree of tables and fields and three
''' lists (core functions, custom functions, persistent variables) from the database's parser, and
''' on Evaluate it parses the text box contents and shows the result or the error message. Page_Load
''' must run first because it sets _server and _database, either from the session's existing objects
''' or by opening the database and caching both in the session, and every loader and the Evaluate
''' handler read _database. Each loader builds a DataTable with Title and Value columns and binds it
''' in a Finally block, so a failure part-way still shows the rows added so far.
''' </summary>
Public Class ctl_ExpressionEditor
    Inherits UserControl

    Protected WithEvents loadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents pnlTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents tbBraravio As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents mpBraravio As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents pvTables As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents tvTables As Global.Telerik.Web.UI.RadTreeView
    Protected WithEvents btnInsert As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pvCoreFunctions As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents lbCoreFunctions As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pvCustomFunctions As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents lbCustomFunctions As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pvPersisVars As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents lbPersistVars As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents Button3 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnlCommands As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlExpression As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtExpression As Global.Telerik.Web.UI.RadTextBox
    Protected WithEvents btnNew As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnEvaluate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnpResult As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtResult As Global.Telerik.Web.UI.RadTextBox

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_ExpressionEditor))

    ''' <summary>
    ''' Held as Object and cast to Server only in InitDatabase; cached in the session under
    ''' "mServer".
    ''' </summary>
    Private _server As Object
    ''' <summary>
    ''' Set on each request by Page_Load; every loader and btnEvaluate_Click dereference it.
    ''' </summary>
    Private _database As Database

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' A session that already holds "mServer" reuses the open objects through WebSupport;
            ' otherwise the database is opened and cached for later requests of the same session.
            If (Session("mServer") IsNot Nothing) Then
                _server = WebSupport.GetBraravioServerObject()
                _database = WebSupport.GetBraravioDatabaseObject()
            Else
                InitDatabase()
            End If

            ' Tree and lists are filled only on the first request; postbacks such as Evaluate or
            ' New do not rebind them.
            If (Not Page.IsPostBack) Then
                LoadTables()
                LoadCoreFunctions()
                LoadCustomFunctions()
                LoadPersistVars()
            End If
        Catch ex As Exception
            ' Load errors are logged as fatal and their message is shown to the user through
            ' WebSupport.ShowError.
            If (_logger.IsFatalEnabled) Then
                _logger.Fatal("Exception", ex)
            End If
            WebSupport.ShowError(ex.Message, Page, False, False)
        End Try
    End Sub

#Region " -Methods- "

    ''' <summary>
    ''' Maps a parser value type to the label shown in the lists; dbValChar and any unlisted type
    ''' both read "String".
    ''' </summary>
    Private Function GetTypeDisplayName(ByVal t As Interop.DbServer.OrgDbValTypesEnum) As String
        Select Case t
            Case Interop.DbServer.OrgDbValTypesEnum.dbValArray
                Return "Array"
            Case Interop.DbServer.OrgDbValTypesEnum.dbValBoolean
                Return "Boolean"
            Case Interop.DbServer.OrgDbValTypesEnum.dbValChar
                Return "String"
            Case Interop.DbServer.OrgDbValTypesEnum.dbValDate
                Return "Date"
            Case Interop.DbServer.OrgDbValTypesEnum.dbValExtended
                Return "Double"
            Case Interop.DbServer.OrgDbValTypesEnum.dbValLong
                Return "Long"
            Case Else
                Return "String"
        End Select
    End Function
    ''' <summary>
    ''' Same idea for field types, with an extra "Document" label; unlisted types fall back to
    ''' "String".
    ''' </summary>
    Private Function GetFieldTypeDisplayName(ByVal t As Interop.DbServer.OrgDbFieldTypesEnum) As String
        Select Case t
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldBoolean
                Return "Boolean"
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldChar
                Return "String"
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldDate
                Return "Date"
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldDocument
                Return "Document"
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldFloat
                Return "Double"
            Case Interop.DbServer.OrgDbFieldTypesEnum.dbFieldLong
                Return "Long"
            Case Else
                Return "String"
        End Select
    End Function

    ''' <summary>
    ''' Title shows the signature with argument types and return type, e.g. a function taking a Long
    ''' and a Date and returning Boolean becomes "Name(Long,Date) As Boolean"; Value holds the same
    ''' call with commas only, "Name(,)".
    ''' </summary>
    Private Sub LoadCustomFunctions()
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Title", GetType(String)))
        dt.Columns.Add(New DataColumn("Value", GetType(String)))

        Dim dr As DataRow

        Try
            For Each cf As CustomFunction In _database.Parser.CustomFunctions
                dr = dt.NewRow
                dr("Title") = cf.Name & GetArgumentsAsString(cf.ArgumentTypes) & " As " & GetTypeDisplayName(cf.ReturnType)
                dr("Value") = cf.Name & GetArgumentsAsString(cf.ArgumentTypes, True)
                dt.Rows.Add(dr)
            Next
        Catch ex As Exception
            ' Errors are only logged; the Finally block still binds whatever rows were collected,
            ' so the list may be partial or empty.
            If (_logger.IsErrorEnabled) Then
                _logger.Error("Exception", ex)
            End If
        Finally
            lbCustomFunctions.DataSource = dt
            lbCustomFunctions.DataBind()
        End Try
    End Sub
    ''' <summary>
    ''' Only Title is filled here; the Value column stays null for every row.
    ''' </summary>
    Private Sub LoadPersistVars()
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Title", GetType(String)))
        dt.Columns.Add(New DataColumn("Value", GetType(String)))

        Dim dr As DataRow

        Try
            For Each cf As PersistVar In _database.Parser.PersistVars
                dr = dt.NewRow
                ' Variables with dbDefault options show their current value through ToString; any
                ' other options show "Name() As Type = ..." without reading Value.
                If cf.Options = Interop.DbServer.OrgDbPersistVarEnum.dbDefault Then
                    dr("Title") = cf.Name & " As " & GetTypeDisplayName(cf.Type) & " = " & cf.Value.ToString()
                Else
                    dr("Title") = cf.Name & "() As " & GetTypeDisplayName(cf.Type) & " = ..."
                End If
                dt.Rows.Add(dr)
            Next
        Catch ex As Exception
            If (_logger.IsErrorEnabled) Then
                _logger.Error("Exception", ex)
            End If
        Finally
            lbPersistVars.DataSource = dt
            lbPersistVars.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Builds "(" plus one entry per array element separated by commas plus ")". With noName True
    ''' the types are left out, so three elements give "(,,)" and an empty array gives "()". The
    ''' loop uses GetLowerBound and GetUpperBound, so arrays that do not start at zero are still
    ''' walked fully. The result is returned as Object and callers concatenate it as text.
    ''' </summary>
    Private Function GetArgumentsAsString(ByVal f As Array, ByVal noName As Boolean) As Object
        Dim s As New StringBuilder
        s.Append("(")
        Dim anz As Integer = 0
        For i As Integer = f.GetLowerBound(0) To f.GetUpperBound(0)
            ' anz counts elements already written so that a comma precedes every element but the
            ' first.
            If anz > 0 Then
                s.Append(",")
            End If
            If noName = False Then
                s.Append(GetTypeDisplayName(f(i)))
            End If
            anz += 1
        Next
        s.Append(")")
        Return s.ToString
    End Function
    Private Function GetArgumentsAsString(ByVal f As Array) As String
        Return GetArgumentsAsString(f, False)
    End Function
    ''' <summary>
    ''' Same shape as LoadCustomFunctions, but over the parser's core functions and bound to
    ''' lbCoreFunctions.
    ''' </summary>
    Private Sub LoadCoreFunctions()
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Title", GetType(String)))
        dt.Columns.Add(New DataColumn("Value", GetType(String)))

        Dim dr As DataRow

        Try
            For Each cf As CoreFunction In _database.Parser.CoreFunctions
                dr = dt.NewRow
                dr("Title") = cf.Name & GetArgumentsAsString(cf.ArgumentTypes) & " As " & GetTypeDisplayName(cf.ReturnType)
                dr("Value") = cf.Name & GetArgumentsAsString(cf.ArgumentTypes, True)
                dt.Rows.Add(dr)
            Next
        Catch ex As Exception
            If (_logger.IsErrorEnabled) Then
                _logger.Error("Exception", ex)
            End If
        Finally
            lbCoreFunctions.DataSource = dt
            lbCoreFunctions.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a flat table the tree turns into a hierarchy: table rows get Ids 1, 2, 3 and no
    ''' ParentId, so they become roots; field rows get Ids from 10001 upward, continuing across
    ''' tables, with ParentId set to their table's Id. With two tables of 3 and 2 fields, fields are
    ''' 10001 to 10003 under 1 and 10004 to 10005 under 2.
    ''' </summary>
    Private Sub LoadTables()
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Id", GetType(Integer)))
        dt.Columns.Add(New DataColumn("ParentId", GetType(Integer)))
        dt.Columns.Add(New DataColumn("Title", GetType(String)))
        dt.Columns.Add(New DataColumn("Value", GetType(String)))

        Dim parentId As Integer = 0
        Dim subId As Integer = 10000

        Try
            For Each t As Interop.DbServer.Table In _database.Tables
                parentId += 1
                AddTable(dt, t, parentId)

                For Each f As Field In t.Fields
                    subId += 1
                    AddField(dt, f, subId, parentId)
                Next
            Next

        Catch ex As Exception

        Finally
            ' Maps the table's columns to the tree's id, parent, text and value before DataBind
            ' reads them.
            tvTables.DataFieldID = "Id"
            tvTables.DataFieldParentID = "ParentId"
            tvTables.DataTextField = "Title"
            tvTables.DataValueField = "Value"
            tvTables.DataSource = dt
            tvTables.DataBind()
        End Try
    End Sub

    ''' <summary>
    ''' Table nodes carry an empty Value and leave ParentId unset (DBNull), which makes them root
    ''' nodes.
    ''' </summary>
    Private Sub AddTable(ByRef dt As DataTable, ByVal t As Interop.DbServer.Table, ByVal id As Integer)
        Dim dr As DataRow = dt.NewRow

        dr("Id") = id
        dr("Title") = t.Name
        dr("Value") = String.Empty
        dt.Rows.Add(dr)
    End Sub
    Private Sub AddField(ByRef dt As DataTable, ByVal fld As Interop.DbServer.Field, ByVal id As Integer, ByVal parentId As Integer)
        Dim dr As DataRow = dt.NewRow

        dr("Id") = id
        dr("ParentId") = parentId
        dr("Title") = fld.Name & " As " & GetFieldTypeDisplayName(fld.Type)
        ' Value joins the name found two Parent levels above the field with the field name, in the
        ' form "X->FieldName".
        dr("Value") = fld.Parent.Parent.Name & "->" & fld.Name
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Opens the database with a fixed path and user through a new Server and caches both objects
    ''' in the session under "mServer" and "mDatabase", the keys Page_Load tests. SyncLock on the
    ''' session object keeps these two writes together against other code locking the same object.
    ''' </summary>
    Private Sub InitDatabase()
        _server = New Interop.DbServer.Server
        _database = CType(CType(_server, Interop.DbServer.Server).Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "", Interop.DbServer.OrgDbOpenEnum.dbOpenDefault), Database)

        SyncLock Session
            Session("mServer") = _server
            Session("mDatabase") = _database
        End SyncLock

    End Sub

#End Region

#Region " -Events- "

    ''' <summary>
    ''' Clears the result first so no stale value remains; the expression text becomes a parser
    ''' request evaluated with default options. Any error, parse errors included, replaces the
    ''' result with the exception message instead of propagating.
    ''' </summary>
    Private Sub btnEvaluate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvaluate.Click
        txtResult.Text = String.Empty
        Try
            Dim parserRequest As ParserRequest

            parserRequest = _database.Parser.CreateRequest(txtExpression.Text, Interop.DbServer.OrgDbCreateRequestEnum.dbRequestDefault)
            txtResult.Text = parserRequest.Evaluate(Interop.DbServer.OrgDbFieldEvalModesEnum.dbEvalDefault).ToString()
        Catch ex As Exception
            txtResult.Text = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Resets both the expression and the result box.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        txtExpression.Text = String.Empty
        txtResult.Text = String.Empty
    End Sub


#End Region

End Class
End Namespace
