' Provides an editor for an attribute record belonging to either addresses or contact persons: the
' user picks a group, an attribute and a value, and enters a description and validity dates; the
' record is then either inserted or updated. Page_Load takes the database from the session or
' opens it, chooses the attribute table from the query string, and lets SetTable resolve the
' matching group, attribute-list and value tables. On the first request it fills the lists as a
' cascade from group to attributes to values, and then copies a stored record into the controls
' when a record OID is given. Selection events repeat that cascade, and btnOk saves the record,
' reloads the opener window and closes this one.
Imports braraVio.Interop.DbServer
Imports braraVio.Web.Resources
Imports Telerik.Web.UI
Imports log4net

Namespace braraVio.Web
Public Class ctl_Merkmale
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' A single logger is shared by all instances; every catch block checks the level before
    ''' logging.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ctl_Merkmale))

    ''' <summary>
    ''' Declared as Object, so the Open call on it is late-bound; it is kept in the session together
    ''' with _database so that later requests reuse the same connection.
    ''' </summary>
    Private _server As Object
    Private _database As Database
    Private _table As Table
    ''' <summary>
    ''' An empty value means a new record is being created; a value from the "recordoid" query
    ''' parameter switches save, prefill and the button caption to edit mode.
    ''' </summary>
    Private _recordOid As String = String.Empty

    ''' <summary>
    ''' These three tables are set by SetTable from the name of _table and must be assigned before
    ''' any Load method or event handler runs.
    ''' </summary>
    Private _tblGroups As Table
    Private _tblAttributeList As Table
    Private _tblValues As Table

    ''' <summary>
    ''' The steps run in a fixed order: database, then table, then SetTable, then the lists. On
    ''' postbacks the lists are not reloaded, so the event handlers work with the items the controls
    ''' already hold.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Session("mServer") IsNot Nothing Then
                SyncLock Session
                    _server = Session("mServer")
                    _database = DirectCast(Session("mDatabase"), Database)
                End SyncLock
            Else
                'Verbindung herstellen
                InitDatabase()
            End If

            ' Without the "table" parameter the address attributes are used; for example,
            ' "?table=AnsprechpartnerMerkmale" selects the contact-person set instead.
            If Request.QueryString("table") IsNot Nothing Then
                _table = _database.Tables(Request.QueryString("table"))
            Else
                _table = _database.Tables("Adressmerkmale")
            End If

            If Request.QueryString("recordoid") IsNot Nothing Then
                'Refresh von Merkmal muss ausgelöst werden
                _recordOid = Request.QueryString("recordoid")
            End If

            ' Runs on every request, postbacks included, because the table fields are instance
            ' fields and start empty each time.
            SetTable()

            If Me.Page.IsPostBack = True Then
                Return
            End If

            ' LoadAttributes also calls LoadValues. FillCurrentRecord runs last so that it
            ' replaces the default first-item selections with the stored ones.
            LoadGroups()
            LoadAttributes()

            If String.IsNullOrEmpty(_recordOid) = False Then
                FillCurrentRecord()
            End If

        Catch ex As Exception
            If _logger.IsErrorEnabled = True Then
                _logger.Error("Exception while loading page", ex)
            End If
            WebSupport.ShowError(ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the two known attribute tables to their group, list and value tables. Any other name
    ''' clears _table and throws, and Page_Load reports that as a fatal error.
    ''' </summary>
    Private Sub SetTable()
        Select Case _table.Name
            Case "AnsprechpartnerMerkmale"
                _tblGroups = _database.Tables("MerkmalgruppeAnsprechpartner")
                _tblAttributeList = _database.Tables("MerkmallisteAnsprechpartner")
                _tblValues = _database.Tables("WerteMerkmalAnsprechpartner")
            Case "Adressmerkmale"
                _tblGroups = _database.Tables("MerkmalgruppeAdressen")
                _tblAttributeList = _database.Tables("MerkmallisteAdressen")
                _tblValues = _database.Tables("WerteMerkmalAdressen")
            Case Else
                _table = Nothing
                Throw New ArgumentException("Unknown attribute table")
        End Select
    End Sub

    ''' <summary>
    ''' Positions _table on the record. An ApplicationException is shown with its own message, while
    ''' any other exception is logged and shown as a fatal error, for instance when the stored
    ''' group, attribute or value text matches no list item and FindItemByText returns Nothing.
    ''' </summary>
    Private Sub FillCurrentRecord()
        Try
            With _table
                If Not .FindOid(_recordOid) Then
                    Throw New ApplicationException(ErrorString.RecordNotFound)
                End If

                txtMemo.Text = .Fields("Beschreibung").Value
                cboGroup.ClearSelection()
                ' An empty stored group selects index 0, which LoadGroups always fills with
                ' "<Alle>".
                If String.IsNullOrEmpty(.Fields("Gruppe").Value) Then
                    cboGroup.SelectedIndex = 0
                Else
                    cboGroup.FindItemByText(.Fields("Gruppe").Value).Selected = True
                End If
                ' The handlers are called directly so that the attribute and value lists are
                ' rebuilt for the chosen group and attribute before the stored texts are searched
                ' in them.
                cboGroup_SelectedIndexChanged(Me, Nothing)

                lstAttributes.ClearChecked()
                lstAttributes.ClearSelection()
                lstAttributes.FindItemByText(.Fields("Merkmal").Value).Selected = True
                lstMerkmal_SelectedIndexChanged(Nothing, Nothing)

                lstValue.ClearChecked()
                lstValue.ClearSelection()
                Dim selectedValue As String = .Fields("Wert").Value
                lstValue.FindItemByText(selectedValue).Selected = True

                ' Any exception while assigning a date is ignored, and the picker keeps whatever
                ' it held before.
                Try
                    dtStart.SelectedDate = .Fields("GültigVom").Value
                Catch ex As Exception
                End Try
                Try
                    dtTo.SelectedDate = .Fields("GültigBis").Value
                Catch ex As Exception
                End Try
            End With

        Catch ex As ApplicationException
            WebSupport.ShowError(ex.Message, Me.Page, False, False)
        Catch ex As Exception
            If _logger.IsFatalEnabled = True Then
                _logger.Fatal("Exception while editing current record", ex)
            End If
            WebSupport.ShowError(ErrorString.FatalError, Me.Page, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Row 0 always holds "&lt;Alle&gt;" with an empty OID, so the combo's index 0 means all
    ''' groups. The real groups follow in the order of the default index and are read inside
    ''' BeginRead and EndRead.
    ''' </summary>
    Private Sub LoadGroups()
        Try
            Dim tbl As DataTable = New DataTable
            tbl.Columns.Add(New DataColumn("RecordOID", GetType(String)))
            tbl.Columns.Add(New DataColumn("Group", GetType(String)))

            Dim row As DataRow = tbl.NewRow
            row.Item("RecordOID") = ""
            row.Item("Group") = "<Alle>"
            tbl.Rows.Add(row)

            With _database.Access()
                .BeginRead()
                With _tblGroups
                    .Indexes.ActivateDefault()
                    .GoTop()
                    While Not .Eof
                        row = tbl.NewRow
                        row.Item("RecordOID") = .RecordOid
                        row.Item("Group") = .Fields("Gruppe").Value.ToString
                        tbl.Rows.Add(row)
                        .Skip(1)
                    End While
                End With
                .EndRead()
            End With
            cboGroup.DataSource = tbl
            cboGroup.DataBind()

            ' Only the first load forces the "<Alle>" entry; on postbacks the selection is kept.
            If Me.Page.IsPostBack = False Then
                cboGroup.SelectedIndex = 0
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' At index 0 the attribute list is switched to its "Merkmal" index; otherwise the group table
    ''' is positioned on the selected group's OID. The loop then reads every record reachable from
    ''' the top of _tblAttributeList under its current index.
    ''' </summary>
    Private Sub LoadAttributes()
        Try
            Dim tbl As DataTable = New DataTable
            tbl.Columns.Add(New DataColumn("RecordOID", GetType(String)))
            tbl.Columns.Add(New DataColumn("Attribute", GetType(String)))

            If cboGroup.SelectedIndex = 0 Then
                'Alle auswählen
                _tblAttributeList.Indexes.SetActiveIndex("Merkmal")
            Else
                'Gruppe suchen
                _tblGroups.FindOid(cboGroup.SelectedValue)
            End If

            'Alle Merkmale in Auswahlfeld hinzufügen
            With _database.Access
                .BeginRead()
                With _tblAttributeList
                    Dim row As DataRow

                    .GoTop()
                    While Not .Eof
                        row = tbl.NewRow
                        row.Item("RecordOID") = .RecordOid
                        row.Item("Attribute") = .Fields("Merkmal").Value.ToString
                        tbl.Rows.Add(row)
                        .Skip(1)
                    End While
                End With
                .EndRead()
            End With

            lstAttributes.DataSource = tbl
            lstAttributes.DataBind()

            ' Selecting the first attribute gives LoadValues a current item. With an empty list,
            ' LoadValues returns at its index check and lstValue keeps its previous items.
            If lstAttributes.Items.Count > 0 Then
                lstAttributes.SelectedIndex = 0
            End If

            LoadValues()

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Positions the attribute list on the selected attribute, then reads the value table inside a
    ''' transaction whose Commit runs in Finally even when reading fails.
    ''' </summary>
    Private Sub LoadValues()
        Try
            If lstAttributes.SelectedIndex < 0 Then
                Return
            End If

            Dim tbl As DataTable = New DataTable
            tbl.Columns.Add(New DataColumn("ID", GetType(String)))
            tbl.Columns.Add(New DataColumn("Value", GetType(String)))

            _tblAttributeList.FindOid(lstAttributes.SelectedValue)

            With _database.Access
                .BeginTransaction(False)
                Try
                With _tblValues
                    Dim row As DataRow
                    Dim wert As String

                    .Indexes.ActivateDefault()
                    .GoTop()

                    ' The first value record decides the result. If it is "<Benutzername>" or
                    ' "<Datum>", the list is bound to an empty table; any other text adds every
                    ' record as an ID/Value pair, so first values "A", "B" give two items.
                    wert = .Fields("Wert").Value.ToString
                    Select Case wert
                        Case "<Benutzername>"
                        Case "<Datum>"
                        Case Else
                            While Not .Eof
                                row = tbl.NewRow
                                row.Item("ID") = .Fields("ID").Value.ToString
                                row.Item("Value") = .Fields("Wert").Value.ToString
                                tbl.Rows.Add(row)
                                .Skip(1)
                            End While
                    End Select
                End With
                Finally
                .Commit()
                End Try
            End With

            lstValue.DataSource = tbl
            lstValue.DataBind()

            ' When items exist but none is selected, the first one is chosen and the attribute
            ' handler is run, which calls LoadValues again.
            If lstValue.Items.Count > 0 AndAlso lstValue.SelectedIndex < 0 Then
                lstValue.SelectedIndex = 0
                lstMerkmal_SelectedIndexChanged(Me, Nothing)
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the database, stores server and database in the session under a lock so that later
    ''' requests take the Page_Load branch that reuses them, and moves the "Adressen" table to the
    ''' top of its default index.
    ''' </summary>
    Private Sub InitDatabase()
        Try
            _server = New Server
            _database = _server.Open("C:\orgdb50\braraVioCRM2010-Professional.odb", "ADMIN", "")

            SyncLock Session
                Session("mServer") = _server
                Session("mDatabase") = _database
            End SyncLock

            With _database.Tables("Adressen")
                .Indexes.ActivateDefault()
                .GoTop()
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The "&lt;Alle&gt;" entry carries an empty OID, which is passed to FindOid like any other
    ''' value before the attribute and value lists are rebuilt.
    ''' </summary>
    Private Sub cboGroup_SelectedIndexChanged(ByVal o As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles cboGroup.SelectedIndexChanged
        Try
            Dim recordOid As String

            ' Also called from FillCurrentRecord with a Nothing event argument, which is never
            ' used. Any exception here is logged and reported, and the attribute list stays as it was.
            recordOid = cboGroup.SelectedValue
            With _database.Access()
                .BeginRead()
                With _tblGroups
                    .FindOid(recordOid)
                End With
                .EndRead()
            End With
            LoadAttributes()
        Catch ex As Exception
            'Protokollieren und melden
            If _logger.IsErrorEnabled = True Then
                _logger.Error("Exception while changing group", ex)
            End If
            WebSupport.ShowError(ErrorString.FatalError, Me.Page, False, True)
            Dim sTmp As String = ""
        End Try
    End Sub

    ''' <summary>
    ''' A change of attribute rebuilds only the value list; the group and attribute lists stay as
    ''' they are.
    ''' </summary>
    Private Sub lstMerkmal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAttributes.SelectedIndexChanged
        LoadValues()
    End Sub

    ''' <summary>
    ''' Any failure, including a missing stored record, is logged and its message is shown; the
    ''' window then stays open.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            With _table
                ' New entries start from a default record, edits from the stored record. Attribute,
                ' value and dates are set only when chosen, the group only when it is not the
                ' "<Alle>" entry, while a missing group selection throws and is shown as an error.
                If String.IsNullOrEmpty(_recordOid) = False Then
                    If Not .FindOid(_recordOid) Then
                        Throw New ApplicationException(ErrorString.RecordNotFound)
                    End If
                Else
                    .Record = .DefaultRecord()
                End If
                If lstAttributes.SelectedItem IsNot Nothing Then
                    .Fields("Merkmal").Value = lstAttributes.SelectedItem.Text
                End If
                If lstValue.SelectedItem IsNot Nothing Then
                    .Fields("Wert").Value = lstValue.SelectedItem.Text
                End If
                .Fields("Beschreibung").Value = txtMemo.Text
                If dtStart.SelectedDate.HasValue = True Then
                    .Fields("GültigVom").Value = dtStart.SelectedDate
                End If
                If dtTo.SelectedDate.HasValue = True Then
                    .Fields("GültigBis").Value = dtTo.SelectedDate
                End If
                ' Index 0 is "<Alle>", so in that case the field keeps the value from the default
                ' record or from the stored record.
                If cboGroup.SelectedIndex <> 0 Then
                    .Fields("Gruppe").Value = cboGroup.SelectedItem.Text
                End If
                If String.IsNullOrEmpty(_recordOid) = False Then
                    .Write()
                Else
                    .Insert()
                End If
            End With
            ' The script runs in the browser after the response arrives: it reloads the window
            ' that opened this one and closes this window.
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "closeIt", "window.opener.location.href=window.opener.location.href;window.close();", True)

        Catch ex As Exception
            If _logger.IsErrorEnabled = True Then
                _logger.Error("Exception while saving merkmal", ex)
            End If
            WebSupport.ShowError(ex.Message, Me.Page, False)
        End Try
    End Sub

    ''' <summary>
    ''' In edit mode the button reads "Aktualisieren" and chkAllMarked is disabled; new records keep
    ''' the caption and state defined in the markup.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If String.IsNullOrEmpty(_recordOid) = False Then
            btnOk.Text = "Aktualisieren"
            chkAllMarked.Enabled = False
        End If
    End Sub

End Class
End Namespace
