' Handles the record actions of the generated frame page for the current table: saving, editing,
' duplicating and creating records, and switching workspace after a save. RecordNew and
' RecordDuplicate load the table's default record and set the ViewState flags "isNew" or
' "isDuplicate". RecordSave later reads those flags to choose between Insert and Write inside one
' transaction, then clears them. The entry actions share the _alwaysDone guard, so once one has
' run, the others return without work. Session keys carry state to the next request, such as
' new-record defaults, the record oid to reopen and the search SQL to drop.
Imports System.Collections.Generic
Imports System.Collections
Imports System.Data
Imports System.Reflection.Emit
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Runtime.InteropServices
Imports System.Reflection.MethodBase
Imports Telerik.Web.UI
Imports System.Xml.XPath
Imports System.Xml
Imports braraVio.Interop.DbServer
Imports System.Web.UI
Imports System.Web.UI.Control

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region "Variablen"

#End Region

#Region "Recordset-Aktionen"

    'Neu
    Private Sub RecordSave(ByVal sender As Object, ByVal e As EventArgs)
        ' _write is set before the _alwaysDone check, so it is raised even when the rest of the
        ' save is skipped.
        _write = True
        ' Shared guard with RecordEdit, RecordDuplicate and RecordNew: whichever runs first sets
        ' _alwaysDone, and later calls return here while it stays set.
        If _alwaysDone Then Exit Sub
        _alwaysDone = True

        If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordSave called")

        ' RecordNew stores _activeLayout under "NewLayout"; the pending new record is being saved
        ' now, so that entry is cleared.
        WriteSession("NewLayout", Nothing)

        Dim FieldListForEvaluation As DataTable = Nothing
        Try
            If _table Is Nothing Then
                Throw New NullReferenceException(Resources.ErrorString.NoTableSelected)
            End If

            'Gibt es diesen Datensatz in der Datenbank oder muss erst einer erstellt werden ?
            Dim NewRecord As Boolean = False
            With _table

                'evtl. muss ein neuer Datensatz erstellt werden
                Dim acc As Access = _database.Access
                ' Every record change below runs in one transaction; the Catch rolls back and
                ' rethrows so the outer handler logs the error and shows it to the user.
                acc.BeginTransaction(False)
                Try

                    ' For a new record the table is reset to its default record and
                    ' SetSearchNewDefaultValues runs before the page controls are copied in.
                    If ViewState("isNew") = "True" Then
                        .Record = .DefaultRecord
                        Call SetSearchNewDefaultValues()
                    End If
                    ' Either flag makes the save an insert, but only "isNew" resets the record
                    ' above; a duplicate keeps the record that RecordDuplicate loaded.
                    If ViewState("isNew") = "True" Then NewRecord = True
                    If ViewState("isDuplicate") = "True" Then NewRecord = True

                    _fieldAlready = New List(Of String)

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Try to save control values to orgDbServer")

                    ' Copies the control values under pnlPage into the current record; NewRecord
                    ' is passed so the copy can tell an insert from an update.
                    Call SaveControlsToField(pnlPage, FieldListForEvaluation, NewRecord)

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Save control values to orgDbServer finished")

                    If NewRecord Then
                        'new record
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Try inserting new record")
                        ' Read after Insert reloads the stored record, so the RecordOid logged
                        ' next is the one of the inserted record.
                        .Insert()
                        .Read()
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("New record created with oid... {0}", .RecordOid)

                        ' Only after an insert is the session entry kept under "dt_" plus the
                        ' active layout cleared, so it is not reused; updates keep it.
                        WriteSession("dt_" & _activeLayout, Nothing)
                    Else
                        'update record
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Trying updating current record with oid... {0}", .RecordOid)
                        .Write()
                        .Read()
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Record successfully updated with oid... {0}", .RecordOid)
                    End If
                    ' Commit happens only after the insert or update and the reread have both
                    ' succeeded.
                    acc.Commit()
                Catch
                    acc.Rollback()
                    Throw
                End Try


                ' Clears the changed-fields value on the server and, through a client script, the
                ' browser field with the same UniqueID, so both start empty after the save.
                changedFields.Value = String.Empty
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "updateChanged", "if(document.getElementById('" & changedFields.UniqueID & "')){document.getElementById('" & changedFields.UniqueID & "').value='';}", True)

                'Änderungenk acknowledgen
                WriteSession("NewValues", Nothing)
                ' Resetting the flags makes the next save update this record instead of inserting
                ' it again.
                ViewState("isNew") = "False"
                ViewState("isDuplicate") = Nothing
                ViewState("TabStripButtonId") = Nothing

                'Workspace wurde gewechselt
                Try
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Checking for ChangeWorkspace")

                    ' If sender is not a Button the cast throws, and the empty Catch below skips
                    ' the workspace check without failing the save.
                    Dim btn = DirectCast(sender, Button)
                    If btn.Attributes("controlName") IsNot Nothing Then
                        Dim controlName As String = btn.Attributes("controlName")

                        If _logger.IsDebugEnabled Then _logger.DebugFormat("ChangeWorkspace detected...")

                        ' Example: controlName "WS_Orders" contains "WS", so the text after the
                        ' first underscore, "Orders", is the target; "dt_Orders" is cleared before
                        ' ChangeWorkspace runs. Without an underscore, IndexOf gives -1 and the
                        ' whole name is used.
                        If controlName.ToUpper.Contains("WS") Then
                            Dim newWorkspace = controlName.Substring(controlName.IndexOf("_") + 1)
                            WriteSession("dt_" & newWorkspace, Nothing)
                            Call ChangeWorkspace(sender, e)
                        End If
                    End If
                Catch ex As Exception
                End Try

                ' Re-enables the menu items that RecordNew or RecordDuplicate disabled while the
                ' record was pending.
                Call ShowContextMenuEntries()
            End With

            radList.Rebind()

            ' Detail tables are reloaded after every insert, and after an update only when the
            ' table reports detail records.
            If NewRecord OrElse _table.DetailRecords Then ReloadDetailTables()

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error(String.Format("Exception in RecordSave => Table: {0}", If(_table Is Nothing, String.Empty, _table.Name)), ex)

            'Feldspezifischer Fehler....
            If _table IsNot Nothing AndAlso _table.LastSaveErrorField IsNot Nothing Then
                Dim TechMsg As String = String.Empty
                Dim NiceMsg As String = String.Empty
                ' If the field lookup returns Nothing, NiceMsg stays empty and the user sees only
                ' the heading line.
                If _table.Fields(_table.LastSaveErrorField) IsNot Nothing Then
                    If _table.Fields(_table.LastSaveErrorField).SaveCheckErrorMessagePrq IsNot Nothing Then
                        NiceMsg = _table.Fields(_table.LastSaveErrorField).SaveCheckErrorMessagePrq.Evaluate(OrgDbFieldEvalModesEnum.orgFieldEvalNone)
                        NiceMsg = String.Concat(NiceMsg, "\n\nFehler in Feld: ", System.Web.HttpUtility.HtmlEncode(_table.LastSaveErrorField.Name))
                    Else
                        NiceMsg = "Fehler in Feld: " & _table.LastSaveErrorField.Name
                    End If
                End If
                TechMsg = "Fehler beim speichern des Datensatzes:" & vbCrLf & NiceMsg
                WebSupport.ShowError(TechMsg, Page, False, False)
                If _logger.IsErrorEnabled Then _logger.ErrorFormat("Client.Fehlermeldung => {0}", TechMsg)
            Else
                Dim TechMsg As String = String.Empty
                Dim NiceMsg As String = "Fehler beim speichern des Datensatzes:" & vbCrLf & ex.Message & TechMsg
                WebSupport.ShowError(NiceMsg, Page, False, False)
                If _logger.IsErrorEnabled Then _logger.ErrorFormat("Client.Fehlermeldung => {0}", NiceMsg)
            End If

        Finally
            ' Runs on success and on failure: clears _newRecord set by RecordNew and the isWrite
            ' flag, and schedules SetCurrentTable with the table name one second after the
            ' document is ready.
            _newRecord = False
            ViewState("isWrite") = "False"
            If _table IsNot Nothing Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMeActive", "$(document).ready(function () { setTimeout(""SetCurrentTable('" & _table.Name & "')"",1000); });", True)
        End Try
    End Sub

    ''' <summary>
    ''' Enables every item of menuPage; errors are only logged, so RecordSave continues even if this
    ''' fails.
    ''' </summary>
    Private Sub ShowContextMenuEntries()
        Try
            For Each menuItem As RadMenuItem In menuPage.Items
                menuItem.Enabled = True
            Next
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while enabling menu items", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Name of the workspace group that lists workspaceName, or an empty string if none
    ''' does. The config comes from _fullConfigFile for generic pages, otherwise from an embedded
    ''' resource.
    ''' </summary>
    Private Function GetWorkspaceGroupForWorkspace(ByVal workspaceName As String) As String
        Dim config As XmlDocument
        If _isGeneric Then
            config = WebSupport.LoadXmlDocumentFromFile(_fullConfigFile)
        Else
            config = New XmlDocument
            config.LoadXml(Resources.Static2.Config)
        End If
        ' The lookup is positional: the fourth child of the root holds the groups, and each
        ' group's first child holds its workspace nodes, matched by their Name attribute.
        For Each child As System.Xml.XmlNode In config.DocumentElement.ChildNodes(3).ChildNodes
            If Not child.HasChildNodes Then Continue For

            For Each grandChild As XmlNode In child.ChildNodes(0).ChildNodes
                If workspaceName = grandChild.Attributes("Name").Value Then
                    Return child.Attributes("Name").Value
                End If
            Next
        Next
        Return String.Empty
    End Function

    Private Sub ChangeWorkspace(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try ChangingWorkspace")
            Dim btn = DirectCast(sender, Button)
            Dim CompleteWorkspaceGroup = btn.Attributes("controlName").Trim
            ' Uses the same split as RecordSave: everything after the first underscore of
            ' controlName is the workspace name.
            Dim NewWorkspace = CompleteWorkspaceGroup.Substring(CompleteWorkspaceGroup.IndexOf("_") + 1)
            Dim NewWorkspaceGroup = GetWorkspaceGroupForWorkspace(NewWorkspace)

            'Suche-SQL löschen
            WriteSession("LastSearchSQL_Search", Nothing)
            ' Together with the line above, all four stored search SQL parts are dropped, so the
            ' new workspace does not reuse the old search.
            WriteSession("LastSearchSQL_Where", Nothing)
            WriteSession("LastSearchSQL_Join", Nothing)
            WriteSession("LastSearchSQL_Order", Nothing)

            ' A "WSNEW_" prefix opens the workspace in new-view mode and stores its table layouts;
            ' any other name clears the single-view and report flags and hands the current record
            ' over.
            If CompleteWorkspaceGroup.ToUpper.Contains("WSNEW_") Then
                'Neue Ansicht
                Dim newstring = DataSupport.GetTableLayoutsForWorkspace(NewWorkspace, _fullConfigFile)

                WriteSession("ChangeWsNewMode", newstring)
            Else
                'WorkspaceAnsicht
                'Muss auf Einzelansicht oder bleiben
                WriteSession("ShowSingleNEW", Nothing)
                WriteSession("DoFirstLoad", Nothing)
                WriteSession("ShowSingleEOF", Nothing)
                WriteSession("GetReportIndex", Nothing)
                WriteSession("SelectReportIndex", Nothing)

                ' The oid in "sRecordOid" wins over the table's current record; it moves to
                ' "ChangeWsRecordOid" and "sRecordOid" is cleared, so the handed-over oid is
                ' consumed once.
                Dim RecordOid As String = ReadSession("sRecordOid")
                If String.IsNullOrEmpty(RecordOid) Then
                    RecordOid = _table.RecordOid
                End If

                If Not String.IsNullOrEmpty(RecordOid) Then
                    WriteSession("ChangeWsRecordOid", RecordOid)
                    WriteSession("sRecordOid", Nothing)
                End If
            End If

            ' raiseRedirect is set True just above, so the reload script is registered on every
            ' call that reaches this point.
            Dim raiseRedirect As Boolean = True
            If raiseRedirect Then
                If _logger.IsDebugEnabled Then _logger.DebugFormat("Changing workspace")
                ' Reloads the top window with group and layout as query values, for example group
                ' "Sales" and workspace "Orders" give WorkspaceGroup=Sales&Layout=Orders; an
                ' unknown workspace gives an empty group.
                ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "reload", "top.location.href='generateFrames.aspx?WorkspaceGroup=" & NewWorkspaceGroup & "&Layout=" & NewWorkspace & "';", True)
            End If


            ' The script runs in the browser only after this response, so these session values are
            ' already set when the reloaded page reads them.
            WriteSession("Workspace", NewWorkspace)
            WriteSession("WorkspaceGroup", NewWorkspaceGroup)

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while changing workspace", ex)
        End Try
    End Sub

    ''' <summary>
    ''' For the two feature tables, edit opens the Merkmale plugin page in a popup with table name
    ''' and record oid and returns True so the caller stops; any other table returns False.
    ''' </summary>
    Private Function HandleButtonEdit()
        With _table
            Select Case .Name
                Case "Adressmerkmale", "AnsprechpartnerMerkmale"
                    ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMerkmale", "window.open('Library/Plugin/Merkmale.aspx?table=" & .Name & "&recordoid=" & _table.RecordOid & "', 'newMerkmal', 'width=350,height=440,left=0,top=0,scrollbars=yes,status=no,toolbar=no,resizable=no,menubar=no,location=no');", True)
                    Return True
            End Select
        End With
        Return False
    End Function

    ''' <summary>
    ''' Vorgaenge opens its plugin popup with the current oid, while the feature tables open
    ''' Merkmale without an oid because the record does not exist yet; True tells RecordNew to stop.
    ''' </summary>
    Private Function HandleButtonNew()
        With _table
            Select Case .Name
                Case "Vorgaenge"
                    ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showVorgang", "window.open('Library/Plugin/OSWFG_FAutoVorgaenge.aspx?table=" & .Name & "&recordoid=" & .RecordOid & "', 'newVorgang', 'width=350,height=440,left=0,top=0,scrollbars=yes,status=no,toolbar=no,resizable=no,menubar=no,location=no');", True)
                    Return True
                Case "Adressmerkmale", "AnsprechpartnerMerkmale"
                    ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMerkmale", "window.open('Library/Plugin/Merkmale.aspx?table=" & .Name & "', 'newMerkmal', 'width=350,height=440,left=0,top=0,scrollbars=yes,status=no,toolbar=no,resizable=no,menubar=no,location=no');", True)
                    Return True
            End Select
        End With
        Return False
    End Function

    ''' <summary>
    ''' Only permission checks and the plugin popup for the feature tables happen here; for other
    ''' tables no further editing work is done after the checks.
    ''' </summary>
    Private Sub RecordEdit()
        Try
            If _alwaysDone Then Exit Sub
            If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordEdit called")
            _alwaysDone = True

            ' No searching for new values for next new record....
            ViewState("TabStripButtonId") = Nothing

            If _table Is Nothing Then
                Throw New ApplicationException(Resources.ErrorString.NoTableSelected)
            End If

            If Not _table.CanWrite Then
                Throw New ApplicationException(Resources.ErrorString.NoPermission)
            End If

            With _table
                If HandleButtonEdit() Then Return
            End With
        Catch ex As ApplicationException
            ' ApplicationException carries the user-facing text from the checks above, so it is
            ' shown as is; other errors are logged and replaced by a generic message.
            WebSupport.ShowError(ex.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while editing record", ex)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Page, False, False)
        End Try
    End Sub

    'Copy
    Private Sub RecordDuplicate(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _alwaysDone Then Exit Sub
            If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordNew called")
            _alwaysDone = True


            ' No searching for new values for next new record....
            ViewState("TabStripButtonId") = Nothing

            If _table Is Nothing Then Exit Sub
            With _table
                If .CanInsert Then
                    ' Moves off the current record unless the cursor is already at the end, then
                    ' loads the default record.
                    If Not .Eof Then .Skip()
                    .Record = .DefaultRecord

                    ' Both flags are set together under a lock on the ViewState object; RecordSave
                    ' reads "isDuplicate" to decide on an insert.
                    SyncLock ViewState
                        ViewState("isDuplicate") = "True"
                        ViewState("isWrite") = "False"
                    End SyncLock

                    ' With _searchSQL set, the stored record oid is cleared.
                    If _searchSQL Then WriteSession("sRecordOid", Nothing)

                    ' Tabs go back to their first page, and the record menu stays disabled until
                    ' RecordSave re-enables it through ShowContextMenuEntries.
                    ResetTabstripPosition(pnlPage)
                    menuPage.FindItemByValue("new").Enabled = False
                    menuPage.FindItemByValue("delete").Enabled = False
                    menuPage.FindItemByValue("copy").Enabled = False
                    menuPage.FindItemByValue("deletedetail").Enabled = False
                    menuPage.FindItemByValue("undelete").Enabled = False
                    menuPage.FindItemByValue("mark").Enabled = False
                    menuPage.FindItemByValue("createtask").Enabled = False
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    'New
    Private Sub RecordNew(ByVal sender As Object, ByVal e As EventArgs)
        ' The outer Finally also runs after Exit Sub, Return or Exit Try inside, so
        ' SetCurrentTable is scheduled whenever a table is set.
        Try

            Try


                If _alwaysDone Then Exit Sub
                If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordNew called")
                _alwaysDone = True

                ' No searching for new values for next new record....
                ViewState("TabStripButtonId") = Nothing

                If _table Is Nothing Then Exit Sub
                With _table

                    ' Tables with a plugin popup stop here, before the default record is loaded.
                    If HandleButtonNew() Then Return

                    ' Exit Try leaves the inner block without touching the record, and the outer
                    ' Finally still runs.
                    If Not .CanInsert Then Exit Try

                    If Not .Eof Then .Skip()
                    .Record = .DefaultRecord
                    SyncLock ViewState
                        ViewState("isNew") = "True"
                        ViewState("isWrite") = "False"
                    End SyncLock
                    ' RecordSave clears this entry when it saves.
                    WriteSession("NewLayout", _activeLayout)

                    If _searchSQL Then WriteSession("sRecordOid", Nothing)

                    ' Nur bei Neu-Aktion über einen Button
                    If TypeOf sender Is Button Then
                        WriteSession("NewValues", Nothing)

                        Dim newRecord As New SortedList(Of String, Object)
                        Call CheckSearchNewDefaultValue(pnlPage, newRecord)

                        If newRecord.Count > 0 Then
                            WriteSession("NewValues", newRecord)
                        End If
                    End If

                    ResetTabstripPosition(pnlPage)

                    menuPage.FindItemByValue("new").Enabled = False
                    menuPage.FindItemByValue("delete").Enabled = False
                    menuPage.FindItemByValue("copy").Enabled = False
                    menuPage.FindItemByValue("deletedetail").Enabled = False
                    menuPage.FindItemByValue("undelete").Enabled = False
                    menuPage.FindItemByValue("mark").Enabled = False
                    menuPage.FindItemByValue("createtask").Enabled = False

                    ' Marks a pending new record; RecordSave clears it in its Finally block.
                    _newRecord = True

                End With

            Catch ex As ApplicationException
                WebSupport.ShowError(ex.Message, Page, False, False)
            Catch ex As Exception
                If _logger.IsErrorEnabled Then _logger.Error("Exception while deleting record", ex)
                ' COMException messages are shown as they are; any other exception shows the
                ' generic fatal error.
                If TypeOf ex Is COMException Then
                    Dim comEx = DirectCast(ex, COMException)
                    WebSupport.ShowError(comEx.Message, Page, False, False)
                Else
                    WebSupport.ShowError(Resources.ErrorString.FatalError, Page, False, False)
                End If
            End Try

        Finally
            If _table IsNot Nothing Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMeActive", "$(document).ready(function () { setTimeout(""SetCurrentTable('" & _table.Name & "')"",1000); });", True)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the controls recursively but descends only into Panels; each RadTabStrip selects its
    ''' first tab, and its RadMultiPage, found by MultiPageID, shows its first page.
    ''' </summary>
    Private Sub ResetTabstripPosition(ByVal objectWithControls As Object)
        If objectWithControls Is Nothing Then Exit Sub
        For Each fldcontrol As Control In objectWithControls.controls
            If TypeOf (fldcontrol) Is Panel Then
                ResetTabstripPosition(fldcontrol)
            ElseIf TypeOf (fldcontrol) Is RadTabStrip Then
                Dim tab = DirectCast(fldcontrol, RadTabStrip)
                tab.SelectedIndex = 0
                ' The multipage is looked up from pnlPage at every depth, not from the panel
                ' currently being walked.
                Dim tabPage = pnlPage.FindControl(tab.MultiPageID)
                If tabPage IsNot Nothing Then
                    Dim mpTab = DirectCast(tabPage, RadMultiPage)
                    mpTab.SelectedIndex = 0
                End If
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
