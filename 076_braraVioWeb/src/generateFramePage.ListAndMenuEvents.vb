' Handles the grid, menu and button events of the generated frame page, and keeps the grid's
' selected row and the bound table's current record in step. When the grid needs data, it rebuilds
' the column list and refills. Each bound row is styled by moving _table onto that row's record,
' evaluating the column parser requests and then moving the cursor back. Selecting a row moves the
' table cursor and emits client script that reloads master or detail frames whose record may have
' changed, and before rendering the grid highlights the table's current record unless the page is
' in new mode. Menu clicks dispatch to record actions, and table insert/write/delete hooks stamp a
' per-table cache file with the current UTC time.
Option Strict Off
Imports System.Web.Configuration
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.IO
Imports braraVio.Web.Resources

#If TARGET_DB <> "ORACLE" Then
Imports System.Data.SqlClient
#Else
Imports System.Data.OracleClient
#End If

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region "Member variables"

#End Region

    ''' <summary>
    ''' For every data row and edit form, positions _table on that row's record and evaluates each
    ''' column's FontParserRequest as an SQL-mode expression. When the resulting string is a key of
    ''' _userFonts, that font is applied to the column's cell. Any exception is logged and
    ''' swallowed, so one failing row does not stop the grid from binding.
    ''' </summary>
    Private Sub radList_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles radList.ItemDataBound
        Dim item As GridEditableItem
        Dim oid As String
        Dim notEmpty As IEnumerable(Of ListColumn)

        Try
            If e.Item.ItemType = GridItemType.EditFormItem OrElse e.Item.ItemType = GridItemType.Item OrElse e.Item.ItemType = GridItemType.AlternatingItem Then
                item = e.Item
                ' The data key comes back as a Guid and is wrapped in braces to give the braced
                ' record-oid form that FindOid is called with.
                Dim tmp As Guid = item.GetDataKeyValue("__Org_RecordOid")
                oid = "{" & tmp.ToString() & "}"

                If Not String.IsNullOrEmpty(oid) Then
                    ' The query is deferred, so Count() and the For Each below each run the filter
                    ' over _columnList again.
                    notEmpty = From p In _columnList Where Not String.IsNullOrEmpty(p.FontParserRequest)
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Found {0} columns with font prq", notEmpty.Count().ToString())

                    If notEmpty.Count() > 0 Then
                        ' Saved before FindOid moves the cursor, so the table can be put back on
                        ' the record it was on before this row was bound.
                        Dim recordOid = _table.RecordOid

                        If _table.FindOid(oid) Then
                            For Each p As ListColumn In notEmpty
                                Dim result = _database.Parser.CreateRequest(p.FontParserRequest, OrgDbCreateRequestEnum.OrgDbCreateRequestDefault).Evaluate(OrgDbFieldEvalModesEnum.OrgDbEvalModeSQLStatement).ToString()
                                If _userFonts.ContainsKey(result) Then
                                    ' Cells are offset by four from the column's Index, so a
                                    ' ListColumn with Index 2 styles cell 6. The colour is parsed
                                    ' as an HTML colour string and the size through
                                    ' FontUnit.Parse.
                                    item.Cells(p.Index + 4).ForeColor = ColorTranslator.FromHtml(_userFonts(result).Color)
                                    item.Cells(p.Index + 4).Font.Bold = _userFonts(result).Bold
                                    item.Cells(p.Index + 4).Font.Italic = _userFonts(result).Italic
                                    item.Cells(p.Index + 4).Font.Underline = _userFonts(result).Underline
                                    item.Cells(p.Index + 4).Font.Size = FontUnit.Parse(_userFonts(result).Size)
                                    item.Cells(p.Index + 4).Font.Name = _userFonts(result).Family
                                End If
                            Next
                        End If

                        ' Restores the cursor saved above, and is skipped when the table had no
                        ' record oid before binding.
                        If Not String.IsNullOrEmpty(recordOid) Then _table.FindOid(recordOid)
                    End If
                End If
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while checking record for font parserrequest", ex)
        End Try
    End Sub
#Region "Table Cache"

#End Region


    ''' <summary>
    ''' Rebuilds _columnList from the active layout before filling, so the columns that
    ''' ItemDataBound styles match the layout being bound.
    ''' </summary>
    Private Sub radList_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles radList.NeedDataSource
        GetListColumnsForTableLayout(_activeLayout, _columnList, False)
        FillGrid()
    End Sub
    Private Sub radList_PageIndexChanged(ByVal source As Object, ByVal e As GridPageChangedEventArgs) Handles radList.PageIndexChanged
        _pageChanged = True
    End Sub

    ''' <summary>
    ''' Runs just before the grid renders. When the table has a current record, the page is not in
    ''' new mode and no row is selected, it selects the row whose key equals _table.RecordOid. When
    ''' rows are already selected, they are left as they are. In eof or new mode the selection is
    ''' cleared.
    ''' </summary>
    Private Sub radList_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles radList.PreRender
        Try
            ' isNew is compared as a string. A missing entry is Nothing, which VB compares as an
            ' empty string, so it is not equal to "False" and the selection is cleared.
            If Not _table.Eof AndAlso Me.ViewState("isNew") = "False" Then
                If radList.SelectedIndexes.Count = 0 Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("no selected record in list => selecting current table.recordoid => {0}", _table.RecordOid)

                    radList.SelectedIndexes.Clear()

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("have {0} items in grid", radList.MasterTableView.Items.Count)

                    ' New Guid accepts the braced oid form. If no row in the grid's items has that
                    ' key, only a warning is logged and nothing is selected.
                    Dim currentItem = radList.MasterTableView.FindItemByKeyValue("__Org_RecordOid", New Guid(_table.RecordOid))
                    If (currentItem IsNot Nothing) Then
                        currentItem.Selected = True
                    Else
                        If _logger.IsWarnEnabled Then _logger.Warn("record not found in grid")
                    End If
                    Return
                End If
            Else
                If _logger.IsDebugEnabled Then _logger.DebugFormat("table ({0}) is eof or new mode", _table.Name)
                radList.SelectedIndexes.Clear()
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while selecting active record in grid", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves new/write mode and moves the table cursor to the grid's selected row. It reloads
    ''' master frames when the first master table's record no longer matches, and detail frames when
    ''' the current record changed. Errors are logged as fatal and swallowed.
    ''' </summary>
    Private Sub radList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radList.SelectedIndexChanged
        Try
            _override = True

            'refresh to-be-hidden contextmenu items
            ShowContextMenuEntries()

            Dim origRecordOid = String.Empty
            If _table.Eof = False Then origRecordOid = _table.RecordOid

            ' Both mode flags are changed under one lock on the ViewState object, so other code
            ' locking the same object sees them change together.
            SyncLock Me.ViewState
                Me.ViewState.Item("isNew") = "False"
                Me.ViewState.Item("isWrite") = Nothing
            End SyncLock

            Dim masterRecordOid = String.Empty
            ' Only the first master relation is checked, and it stays empty when that master table
            ' has no current record.
            If _table.MasterRelations.Count > 0 AndAlso _table.MasterRelations.Item(0).MasterTable.Eof = False Then masterRecordOid = _table.MasterRelations.Item(0).MasterTable.RecordOid

            If _logger.IsDebugEnabled Then _logger.Debug("Record in gridview selected")
            'Try and set the active record in the table based on the value selected in the grid
            If radList.SelectedItems.Count > 0 Then
                Dim selItem As GridEditableItem = radList.SelectedItems(0)
                Dim tmp As Guid = selItem.GetDataKeyValue("__Org_RecordOid")
                Dim recordoid = "{" & tmp.ToString() & "}"

                If _logger.IsDebugEnabled Then _logger.DebugFormat("Recordoid for selected item => {0}", recordoid)

                'Location the record in the table
                If _table.FindOid(recordoid) = False Then
                    If _logger.IsWarnEnabled Then _logger.WarnFormat("Cannot found recordoid in current table => {0} / {1}", _table.Name, recordoid)
                End If

                'find master record
                If String.IsNullOrWhiteSpace(masterRecordOid) = False Then
                    ' Checked after FindOid, so a different first-master record after the move
                    ' triggers the reload. A master table at Eof also counts as changed.
                    If _table.MasterRelations.Item(0).MasterTable.Eof OrElse masterRecordOid <> _table.MasterRelations.Item(0).MasterTable.RecordOid Then ReloadMasterTables()
                End If
            End If

            ' When the table was at Eof before the selection, origRecordOid is empty and no detail
            ' reload is emitted.
            If Not String.IsNullOrEmpty(origRecordOid) AndAlso origRecordOid <> _table.RecordOid Then ReloadDetailTables()
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while selecting record with gridview", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the detail table names through DataSupport.AddDetailTables and builds one
    ''' JavaScript statement per name. Each statement reassigns top.frames[name].location to itself,
    ''' which reloads that frame, and only if such a frame exists. The script is registered once
    ''' under the key "reloadDetailTables".
    ''' </summary>
    Private Sub ReloadDetailTables()
        If _table.DetailRelations.Count > 0 Then
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Preparing reload of visible detail tables")

            Dim output As String = String.Empty
            Dim tableList As New List(Of String)

            DataSupport.AddDetailTables(tableList, _table.DetailRelations)

            For Each table As String In tableList
                ' Skips names whose quoted form is already in the script. For example, a list of
                ' "Orders", "Orders" yields a single reload statement.
                If Not output.Contains("""" & table & """") Then
                    output = output & "if (top.frames[""" & table & """]) { top.frames[""" & table & """].location = top.frames[""" & table & """].location; }"
                End If
            Next

            If Not String.IsNullOrEmpty(output) Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "reloadDetailTables", output, True)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ReloadDetailTables for master tables, under its own script key so both reloads can
    ''' be registered in the same response.
    ''' </summary>
    Private Sub ReloadMasterTables()
        If _table.MasterRelations.Count > 0 Then
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Preparing reload of visible detail tables")

            Dim output As String = String.Empty
            Dim tableList As New List(Of String)

            DataSupport.AddMasterTables(tableList, _table.MasterRelations)

            For Each table As String In tableList
                If Not output.Contains("""" & table & """") Then
                    output = output & "if (top.frames[""" & table & """]) { top.frames[""" & table & """].location = top.frames[""" & table & """].location; }"
                End If
            Next

            If Not String.IsNullOrEmpty(output) Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "reloadMasterTables", output, True)
        End If
    End Sub

#Region "Scriptmanager events"

    'To display unhandled errors inside the scriptmanager
    Private Sub RadScriptManager1_AsyncPostBackError(ByVal sender As Object, ByVal e As System.Web.UI.AsyncPostBackErrorEventArgs) Handles myScriptManager.AsyncPostBackError
        ' Logs the async postback exception and replaces the message sent to the client with the
        ' generic fatal error text.
        If _logger.IsFatalEnabled Then _logger.Fatal("Exception in postback", e.Exception)

        myScriptManager.AsyncPostBackErrorMessage = ErrorString.FatalError
    End Sub
#End Region

#Region "nodig voor OSTM Plugin"
    ''' <summary>
    ''' Requires a table with a current record and throws otherwise. It then sends the top window to
    ''' generateFrames.aspx with a Plugin parameter. The whole TaskManager path, including its
    ''' tableName and recordId query string, is URL-encoded into that single parameter, and recordId
    ''' comes from the record's ID field.
    ''' </summary>
    Private Sub OSTM_CreateNewTask()
        If (_table Is Nothing) Then
            Throw New Exception(ErrorString.NoTableSelected)
        End If

        If _table.Eof Then
            Throw New Exception(ErrorString.NoRecordSelected)
        End If

        ScriptManager.RegisterClientScriptBlock(Me.Page, GetType(String), "braraVioWebTask", "top.location.href='generateFrames.aspx?Plugin=" & HttpUtility.UrlEncode(" Library/Plugin/TaskManager.aspx?tableName=" & _table.Name & "&recordId=" & _table.Fields("ID").Value) & " ';", True)
    End Sub
#End Region

#Region "Fields"

#End Region


    ''' <summary>
    ''' delete an assigned file 
    ''' </summary>
    Protected Sub delDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delDocument.Click
        ' The hidden documentField carries the name of the document field to clear. Validation
        ' failures raise ApplicationException and show their own message to the user; any other
        ' exception is logged and shown as the generic fatal error. documentField is reset only
        ' after a successful write.
        Try
            Dim btn As Button = sender
            Dim inputFieldName As String = documentField.Value
            If String.IsNullOrEmpty(inputFieldName) Then Throw New ApplicationException(ErrorString.NoFieldSelected)

            If (_table Is Nothing) Then Throw New ApplicationException(ErrorString.NoTableSelected)

            If (_table.Eof) Then Throw New ApplicationException(ErrorString.NoRecordSelected)

            With _table
                ' The field's write permission is checked before the value is cleared and the
                ' record is written.
                If Not .Fields.Item(inputFieldName).CanWrite Then Throw New ApplicationException(ErrorString.NoPermission)

                .Fields.Item(inputFieldName).Value = Nothing
                .Write()
            End With
            documentField.Value = String.Empty
        Catch appEx As ApplicationException
            WebSupport.ShowError(appEx.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while deleting document", ex)

            WebSupport.ShowError(ErrorString.FatalError, Page, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the lower-cased item value to the matching record action. Exceptions are only
    ''' logged, and the Finally clears the menu's selected item whether or not the action failed.
    ''' </summary>
    Private Sub menuPage_ItemClick(ByVal sender As Object, ByVal e As RadMenuEventArgs) Handles menuPage.ItemClick
        Try
            Try
                Select Case e.Item.Value.ToLower
                    Case "new"
                        btnNewDS_Click(Me, Nothing)
                    Case "copy"
                        RecordDuplicate(Me, Nothing)
                    Case "save"
                        RecordSave(Me, Nothing)
                    Case "delete"
                        RecordDelete(Me, Nothing)
                    Case "edit"
                        RecordEdit()
                    Case "deletedetail"
                        RecordDeleteDetail(Me, Nothing)
                    Case "undelete" 'niet zichtbaar in het menu
                    Case "move"
                    Case "createtask"
                        OSTM_CreateNewTask()
                    Case "savenew"
                        ' Saves first, then starts a new record, so the edited record is written
                        ' before the form switches to new mode.
                        btnSaveDS_Click(Me, Nothing)
                        btnNewDS_Click(Me, Nothing)
                    Case "mark"
                        btnMarkDS_Click(Me, Nothing)
                    Case Else
                End Select
            Catch ex As Exception
                If _logger.IsErrorEnabled Then _logger.Error("Exception", ex)
            End Try
        Finally
            menuPage.ClearSelectedItem()
        End Try
    End Sub
    Private Sub btnImgMark_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnImgMark.Click
        Try
            ' Shares the mark action with the menu's "mark" entry and only logs failures.
            btnMarkDS_Click(Me, Nothing)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception", ex)
        End Try
    End Sub


    ''' <summary>
    ''' The insert, write and delete hooks overwrite Cache/&lt;table&gt;.cache with the current UTC
    ''' time and leave pbContinue unchanged, so the operation goes ahead. These three hooks have no
    ''' exception handling of their own.
    ''' </summary>
    Private Sub _table_BeforeDelete(ByRef pbContinue As Boolean)
        Dim pageCache As String = Server.MapPath("Cache/" & _table.Name & ".cache")
        System.IO.File.WriteAllText(pageCache, DateTime.UtcNow.ToString)
    End Sub

    Private Sub _table_BeforeInsert(ByRef pbContinue As Boolean)
        Dim pageCache As String = Server.MapPath("Cache/" & _table.Name & ".cache")
        System.IO.File.WriteAllText(pageCache, DateTime.UtcNow.ToString)
    End Sub

    Private Sub _table_BeforeWrite(ByRef pbContinue As Boolean)
        Dim pageCache As String = Server.MapPath("Cache/" & _table.Name & ".cache")
        System.IO.File.WriteAllText(pageCache, DateTime.UtcNow.ToString)
    End Sub

    ''' <summary>
    ''' Returns early for the four listed change aspects. Any other aspect stamps the table's cache
    ''' file with the current UTC time, and I/O errors are caught and ignored.
    ''' </summary>
    Private Sub _table_Changed(ByVal ChangedAspect As braraVio.Interop.DbServer.OrgDbTableChangedEnum)
        Select Case ChangedAspect
            Case OrgDbTableChangedEnum.OrgDbTableChangedAll, OrgDbTableChangedEnum.OrgDbTableChangedCurrent, OrgDbTableChangedEnum.OrgDbTableChangedFile, OrgDbTableChangedEnum.OrgDbTableChangedFileCurrent
                Return
            Case Else
                'continue
        End Select

        Try
            Dim pageCache As String = Server.MapPath("Cache/" & _table.Name & ".cache")
            System.IO.File.WriteAllText(pageCache, DateTime.UtcNow.ToString)
        Catch ex As Exception
            Dim exMessage = ex.Message
        End Try
    End Sub

    Private Sub menuExistingDocument_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs) Handles menuExistingDocument.ItemClick
        Dim selected As String = e.Item.Value
        Select Case selected
            Case "delete"
            Case "save"
            Case Else
        End Select
    End Sub

    Private Sub menuNewDocument_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs) Handles menuNewDocument.ItemClick
    End Sub

    ''' <summary>
    ''' "AllTenants" toggles the database-wide all-tenants flag, "NewTenants" toggles IncludeNew on
    ''' this table, and any other non-empty value adds that tenant if it is not a member or removes
    ''' it if it is. The menu is then rebuilt to reflect the new state, and its selection is cleared
    ''' in the Finally.
    ''' </summary>
    Private Sub menuTenants_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs) Handles menuTenants.ItemClick
        Try
            Try
                Select Case e.Item.Value
                    Case "AllTenants"
                        _database.Tables.ShowRecordsForAllTenants = Not _database.Tables.ShowRecordsForAllTenants
                    Case "NewTenants"
                        _table.Tenants.IncludeNew = Not _table.Tenants.IncludeNew
                    Case Else
                        If Not String.IsNullOrEmpty(e.Item.Value) Then
                            If _table.Tenants.IsMember(e.Item.Value) = False Then
                                _table.Tenants.Add(e.Item.Value)
                            Else
                                _table.Tenants.Remove(e.Item.Value)
                            End If
                        End If
                End Select

                BuildTenantsMenu()

            Catch ex As Exception
                If _logger.IsFatalEnabled Then _logger.Fatal("Exception while menuTenants action", ex)
                WebSupport.ShowError(ErrorString.FatalError, Page, False, False)
            End Try
        Finally
            menuTenants.ClearSelectedItem()
        End Try
    End Sub

    Private Structure ValueIndex
        Dim value As String
        Dim index As Integer
    End Structure
End Class
End Namespace
