' A country picker that writes a two-letter country key into a database field chosen through the
' Table and Field properties. On load it takes the server and database from session, closes the
' browser window if either is missing, and reads the field's current value so the matching grid
' row is preselected on first display. The grid's rows come from a country dictionary cached in
' session and filled from the "Laender" table on first use. Search applies prefix filters to the
' grid, and OK saves the chosen key, reloads the opener window and closes this one.
Imports braraVio.Interop.DbServer
Imports System.Collections.Generic
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.Linq

Namespace braraVio.Web
Partial Class ctlChooseCountry
    Inherits System.Web.UI.UserControl

    Private _database As Database
    Private _server As VersionIndependentServer

    Private _table As String = String.Empty
    Private _field As String = String.Empty
    Private _value As String = String.Empty
    ''' <summary>
    ''' Keyed by the Iso_2 code; each value is a one-entry dictionary mapping the German name to the
    ''' international name.
    ''' </summary>
    Private _landerDict As New Dictionary(Of String, Dictionary(Of String, String))


    Public Property Table As String
        Get
            Return _table
        End Get
        Set(ByVal value As String)
            _table = value
        End Set
    End Property

    Public Property Field As String
        Get
            Return _field
        End Get
        Set(ByVal value As String)
            _field = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            ' Blank input is ignored, so _value stays empty and no row is preselected; other input
            ' is trimmed and uppercased, so " de" becomes "DE" to match the grid's key column.
            If Not String.IsNullOrWhiteSpace(value) Then
                _value = value.Trim.ToUpper
            End If
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("mServer") IsNot Nothing Then
            SyncLock Session
                _server = DirectCast(Session("mServer"), VersionIndependentServer)
                _database = DirectCast(Session("mDatabase"), Database)
            End SyncLock
            If _database Is Nothing Then
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "Close", "window.close();", True)
            Else
                ' The lookup uses _table and _field, so both properties must be set before Load
                ' runs.
                Me.Value = CStr(_database.Tables(_table).Fields(_field).Value)
            End If
        Else
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "Close", "window.close();", True)
        End If

    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' With no row selected nothing is written and the window stays open.
        If gvCountries.SelectedIndexes.Count > 0 Then
            Dim isoCode = gvCountries.SelectedValue
            ' The grid's selected key is stored and persisted by Write before the opener is
            ' refreshed, so the opener shows the saved value.
            _database.Tables(_table).Fields(_field).Value = isoCode
            _database.Tables(_table).Write()
            ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "Close", "window.opener.location.href=window.opener.location.href;window.close();", True)
        End If
    End Sub

    ''' <summary>
    ''' Joins each non-blank box as a prefix LIKE with AND, doubling single quotes; German "Ba" plus
    ''' Short "B" gives "[German] LIKE 'Ba%' AND [Short] LIKE 'B%'". All blank yields an empty
    ''' expression, showing every row.
    ''' </summary>
    Private Sub HandleFilter()
        Dim mWhereClause As String
        Dim germanText As String = txtGerman.Text
        Dim internationalText As String = txtInternational.Text
        Dim shortText As String = txtShort.Text

        mWhereClause = String.Empty

        If Not String.IsNullOrWhiteSpace(germanText) Then
            mWhereClause &= String.Format("[German] LIKE '{0}%'", germanText.Replace("'", "''"))
        End If

        If Not String.IsNullOrWhiteSpace(internationalText) Then
            If Not String.IsNullOrWhiteSpace(mWhereClause) Then
                mWhereClause &= " AND "
            End If
            mWhereClause &= String.Format("[International] LIKE '{0}%'", internationalText.Replace("'", "''"))
        End If

        If Not String.IsNullOrWhiteSpace(shortText) Then
            If Not String.IsNullOrWhiteSpace(mWhereClause) Then
                mWhereClause &= " AND "
            End If
            mWhereClause &= String.Format("[Short] LIKE '{0}%'", shortText.Replace("'", "''"))
        End If
        
        gvCountries.MasterTableView.FilterExpression = mWhereClause
        gvCountries.Rebind()

    End Sub

    Private Sub gvCountries_DataBound(sender As Object, e As System.EventArgs) Handles gvCountries.DataBound
        ' Preselecting only on the first request keeps a later rebind, such as after a search,
        ' from overriding the user's choice.
        If Not Page.IsPostBack AndAlso Not String.IsNullOrWhiteSpace(_value) Then
            ' Column 2 is the Short column, which holds the Iso_2 key.
            Dim gridDataItem As GridDataItem = (From i As GridDataItem In gvCountries.MasterTableView.Items Where i.DataItem(2) = _value).FirstOrDefault
            If gridDataItem IsNot Nothing Then
                gridDataItem.Selected = True
            End If
        End If
    End Sub

    Private Sub gvCountries_NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs) Handles gvCountries.NeedDataSource
        Dim mDtLaender As New DataTable
        mDtLaender.Columns.Add(New DataColumn("German", GetType(System.String)))
        mDtLaender.Columns.Add(New DataColumn("International", GetType(System.String)))
        mDtLaender.Columns.Add(New DataColumn("Short", GetType(System.String)))
        _landerDict = DirectCast(Session("OSWEBCL_Laender"), Dictionary(Of String, Dictionary(Of String, String)))
        If _landerDict Is Nothing Then
            _landerDict = New Dictionary(Of String, Dictionary(Of String, String))
        End If
        ' An empty cache, whether missing or empty in session, triggers a full read of the table;
        ' otherwise the session copy is reused across requests.
        If _landerDict.Count = 0 Then
            Dim mTable As Table = _database.Tables("Laender")
            mTable.GoTop()
            Do While Not mTable.Eof
                Dim landDict As New Dictionary(Of String, String)
                landDict.Add(CStr(mTable.Fields("NameDE").Value),
                             CStr(mTable.Fields("NameInt").Value))
                ' Dictionary.Add throws if two records share an Iso_2 code.
                _landerDict.Add(CStr(mTable.Fields("Iso_2").Value), landDict)
                mTable.Skip(1)
            Loop
            mTable = Nothing
            Session("OSWEBCL_Laender") = _landerDict
        End If
        Dim currentRow As DataRow
        For Each landKey As String In _landerDict.Keys
            currentRow = mDtLaender.NewRow()
            ' Each inner dictionary has exactly one entry, so its first key is the German name and
            ' that key's value is the international name.
            currentRow(0) = _landerDict(landKey).Keys(0)
            currentRow(1) = _landerDict(landKey)(_landerDict(landKey).Keys(0))
            currentRow(2) = landKey
            mDtLaender.Rows.Add(currentRow)
        Next
        gvCountries.DataSource = mDtLaender
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        HandleFilter()
    End Sub
End Class
End Namespace
