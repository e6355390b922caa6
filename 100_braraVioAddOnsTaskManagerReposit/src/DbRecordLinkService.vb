' Resolves record links: it builds link values from the active table's current record or from a
' table name and ID, reports whether a table can be shown, and navigates the host application to a
' linked record. To show a record, it picks a workspace for the table through a fixed chain of
' stored defaults, falling back to a scan of all usable workspaces. It then activates that
' workspace and a table that has a layout, positions the table on the record and activates the
' application. The Table-to-Workspace dictionary is shared by every lookup, so earlier lookups
' shape later ones.
Imports braraVio.AddOns.TaskManager.Model
Imports braraVio.Interop.Data
Imports braraVio.Interop.DbServer

Public Class DbRecordLinkService
    Implements IRecordLinkService

    ''' <summary>
    ''' Shared by all instances; most debug calls are guarded by IsDebugEnabled so message strings
    ''' are only built when debug logging is on.
    ''' </summary>
    Private Shared ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DbRecordLinkService))

    ''' <summary>
    ''' Assigned once in the constructor and never Nothing afterwards, so no method rechecks it.
    ''' </summary>
    Private _orgData As Application
    ''' <summary>
    ''' Cache keyed by Table object reference, whose values may be Nothing to remember that no
    ''' workspace was found. Any default-workspace lookup that succeeds adds an entry only if the
    ''' table has none yet. GetTargetTableWorkspace then answers from the cache first, so the first
    ''' workspace recorded for a table wins for the lifetime of the instance.
    ''' </summary>
    Private ReadOnly _tblWorkspacesDict As New Dictionary(Of Table, Workspace)()
    ''' <summary>
    ''' CanShow answers True for this exact table name without consulting the database.
    ''' </summary>
    Private Const _oneNoteTableIdentifier As String = "OneNoteApplication"

    ''' <summary>
    '''     Create the RecordLinkService instance by setting Activedata
    ''' </summary>
    ''' <param name="orgData">The current orgDataApplication of this AddOn</param>
    ''' <exception cref="ArgumentNullException">If orgData is null</exception>
    Public Sub New(orgData As Application)
        If _logger.IsDebugEnabled Then _logger.Debug("Create DbRecordLinkService instance")

        If orgData Is Nothing Then
            _logger.Error("Exception: orgData is null")
            Throw New ArgumentNullException(NameOf(orgData), "orgData is null.")
        End If
        _orgData = orgData
        If _logger.IsDebugEnabled Then _logger.Debug("created instance of DbRecordLinkService")
    End Sub

    ''' <summary>
    ''' Builds the link from whatever record the active table is positioned on; any failure is
    ''' logged and rethrown as an ApplicationException with the original as inner exception.
    ''' </summary>
    Public Function Create() As Model.RecordLink Implements IRecordLinkService.Create
        If _logger.IsDebugEnabled Then _logger.Debug("Entry Create() RecordLink")

        Try
            ' At end of file there is no current record to describe, so the shared empty link is
            ' returned instead of calling the creator.
            If _orgData.ActiveTable.Eof Then
                Return RecordLink.EmptyRecordLink
            End If
            Dim rawLinkCreator = New TableRecordLinkCreator()
            Return rawLinkCreator.Create(_orgData.ActiveTable)
        Catch ex As Exception
            _logger.Error("Create record link exception", ex)
            Throw New ApplicationException(My.Resources.Strings.ErrFailedToCreateDataLink, ex)
        End Try
    End Function


    ''' <summary>
    ''' Finds the record whose ID equals id and builds a link from it. Each failed precondition
    ''' returns RecordLink.EmptyRecordLink instead of throwing: unknown table, no ID field, no ID
    ''' index, or no matching record. Only unexpected errors are wrapped in an ApplicationException.
    ''' </summary>
    Public Function Create(ByVal tableName As String,
                           ByVal id As String) As Model.RecordLink Implements IRecordLinkService.Create
        If _logger.IsDebugEnabled Then _logger.Debug("Entry Create(tableName As String, id As String) RecordLink")

        Try

            If Not _orgData.Database.Tables.IsItem(tableName) Then
                Return RecordLink.EmptyRecordLink
            End If

            Dim tbl As Table = _orgData.Database.Tables(tableName)
            If Not tbl.Fields.IsItem("ID") Then
                Return RecordLink.EmptyRecordLink
            End If
            If Not tbl.Indexes.IsItem("ID") Then
                Return RecordLink.EmptyRecordLink
            End If
            ' Switches the table to the ID index so the following Find searches ID values; the
            ' previous active index is not restored here, so ID remains active afterwards.
            tbl.Indexes.SetActiveIndex("ID", OrgDbNavEnum.orgDbNavLocate)
            If Not tbl.Find(id, OrgDbNavEnum.orgDbNavLocate) Then
                Return RecordLink.EmptyRecordLink
            End If

            ' Find has moved the table cursor to the matching record, and the creator reads that
            ' current record of tbl.
            Dim rawLinkCreator = New TableRecordLinkCreator()
            Return rawLinkCreator.Create(tbl)
        Catch ex As Exception
            _logger.Error("Create record link exception", ex)
            Throw New ApplicationException(My.Resources.Strings.ErrFailedToCreateDataLink, ex)
        End Try
    End Function


    ''' <summary>
    ''' Unlike ShowInApplication, this resolves the workspace with pSetWorkspaceGroup False, so the
    ''' active workspace group is not switched. A successful lookup can still add an entry to the
    ''' workspace cache. Any exception becomes False.
    ''' </summary>
    Public Function CanShow(tableName As String) As Boolean Implements IRecordLinkService.CanShow
        If _logger.IsDebugEnabled Then _logger.DebugFormat("Entry CanShow('{0}')", tableName)

        Try
            If tableName = _oneNoteTableIdentifier Then
                Return True
            End If

            If Not _orgData.Database.Tables.IsItem(tableName) Then
                Return False
            End If

            ' True whenever any step of the workspace chain yields a workspace; a table the user
            ' cannot read always yields Nothing and so False.
            If (GetTableWorkspace(tbl:=_orgData.Database.Tables(tableName), pSetWorkspaceGroup:=False) IsNot Nothing) Then
                If _logger.IsDebugEnabled Then _logger.Debug("Return True")
                Return True
            End If
            If _logger.IsDebugEnabled Then _logger.Debug("Return False")
            Return False
        Catch ex As Exception
            _logger.Error("Exception by checking if record link can be showed", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Throws ArgumentException for the empty link and ApplicationException when permission checks,
    ''' index access or the record search fail; all of these are logged and rethrown unchanged by
    ''' the outer Catch. If no workspace can be found, it only logs a warning and returns without
    ''' activating the application.
    ''' </summary>
    Public Sub ShowInApplication(linkedRecord As RecordLink) Implements IRecordLinkService.ShowInApplication
        If _logger.IsDebugEnabled Then _logger.Debug("Entry ShowInApplication(linkedRecord)")

        Try

            If linkedRecord.Equals(RecordLink.EmptyRecordLink) Then
                If _logger.IsWarnEnabled Then _logger.Warn(My.Resources.Strings.ErrCannotDisplayEmptyLink)
                Throw New ArgumentException(My.Resources.Strings.ErrCannotDisplayEmptyLink)
            End If

            Dim tbl As Table

            Try
                ' Indexing Tables with an unknown name raises here, which the inner Catch turns
                ' into the table-permission ApplicationException.
                tbl = _orgData.Database.Tables(linkedRecord.TableName)
                If AppShowTable(tbl) Is Nothing Then
                    If _logger.IsWarnEnabled Then _logger.Warn("Cannot find or have no permission to show table record: " & linkedRecord.TableName)
                    Return
                End If
            Catch ex As Exception
                If _logger.IsWarnEnabled Then _logger.WarnFormat(My.Resources.Strings.WarnTablePermissionFailed,
                                                                 linkedRecord.TableName)
                Throw New ApplicationException(String.Format(My.Resources.Strings.WarnTablePermissionFailed,
                                                             linkedRecord.TableName), ex)
            End Try

            ' The stored identifier is treated as an OID when it parses as a non-empty GUID and as
            ' a plain ID otherwise. For example, a value in the standard 8-4-4-4-12 hex GUID form
            ' takes the FindOid branch, while a value such as "1042" fails to parse, leaving
            ' localOid at Guid.Empty, and is searched through the ID index.
            Dim localOid As Guid = Guid.Empty
            Guid.TryParse(linkedRecord.RecordIdOrOid, localOid)
            Dim bFound As Boolean
            If localOid <> Guid.Empty Then
                bFound = tbl.FindOid(linkedRecord.RecordIdOrOid)
            Else
                ' Remembers the active index so the user's sort order is put back after the ID
                ' search succeeds or returns False.
                Dim iActiveIndexName As String = tbl.Indexes.ActiveIndex.Name
                Try
                    tbl.Indexes.SetActiveIndex("ID")
                Catch ex1 As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn(My.Resources.Strings.ErrCannotAccessIndexID)
                    Throw New ApplicationException(My.Resources.Strings.ErrCannotAccessIndexID, ex1)
                End Try

                Try
                    bFound = tbl.Find(linkedRecord.RecordIdOrOid)
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.WarnFormat(My.Resources.Strings.ErrCannotFindRecordId,
                                                                     linkedRecord.RecordIdOrOid)
                    Throw New ApplicationException(String.Format(My.Resources.Strings.ErrCannotFindRecordId,
                                                                 linkedRecord.RecordIdOrOid),
                                                   ex)
                End Try
                tbl.Indexes.SetActiveIndex(iActiveIndexName)
            End If
            ' Both the OID and the ID branch end here; a record that is not found is an error,
            ' unlike in Create, where it yields an empty link.
            If Not bFound Then
                If _logger.IsWarnEnabled Then _logger.WarnFormat(My.Resources.Strings.ErrCannotFindRecordId,
                                                                 linkedRecord.RecordIdOrOid)
                Throw New ApplicationException(String.Format(My.Resources.Strings.ErrCannotFindRecordId,
                                                             linkedRecord.RecordIdOrOid))
            End If
        Catch ex As Exception
            _logger.Error("Exception in ShowInApplication", ex)
            Throw
        End Try
        ' Runs only after the record was located; a failure to bring the application forward is
        ' logged but not rethrown, since navigation already happened.
        Try
            _orgData.Activate()
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Failed to _orgData.Activate()", ex)
        End Try

        If _logger.IsDebugEnabled Then _logger.Debug("Executed ShowInApplication(linkedRecord).")
    End Sub

    ''' <summary>
    ''' Set active workspace and active table if table is allowed to see in this workspace
    ''' </summary>
    ''' <param name="pTable">Table to access</param>
    ''' <returns>Workspace</returns>
    Private Function AppShowTable(pTable As Table) As Workspace
        ' Resolves the workspace with pSetWorkspaceGroup True, so a group named in a stored
        ' default also becomes the active workspace group before the table is activated.
        Dim wrk As Workspace = GetTableWorkspace(tbl:=pTable, pSetWorkspaceGroup:=True)
        If wrk IsNot Nothing Then
            SetActiveTable(ptbl:=pTable, pWorkspace:=wrk)
        End If

        Return wrk
    End Function

    ''' <summary>
    '''     Get the workspace in which the given table will be shown.
    ''' </summary>
    ''' <param name="tbl">
    ''' <para>Table</para>
    ''' </param>
    ''' <returns>Workspace or null</returns>
    ''' <remarks>
    '''     First we check if the saved workspace in the Default workspace table of the current user is allowed and exists.
    '''     Then we check if the saved workspace in the profile effective user is allowed and exists.
    ''' </remarks>
    Private Function GetTableWorkspace(tbl As Table, pSetWorkspaceGroup As Boolean) As Workspace
        ' Sources are tried in a fixed order and the first usable workspace wins. The order is the
        ' current user's private DefaultWorkspaces property, then the active workspace group's
        ' property, then the active table layout's property, then the table's own DefaultWorkspace
        ' property, and finally the cache or workspace scan.
        If tbl.CanRead Then
            If _logger.IsDebugEnabled Then _logger.Debug("Check GetUserDefaultWorkspace(pTable)")

            Dim wrk As Workspace = GetUserDefaultWorkspace(ptbl:=tbl,
                                                           pSetWorkspaceGroup:=pSetWorkspaceGroup)
            If wrk IsNot Nothing AndAlso wrk.CanUse Then
                If _logger.IsDebugEnabled Then _logger.Debug("Return wrk = GetUserDefaultWorkspace(pTable)")
                Return wrk
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("Check GetSourceWorkspaceGroupDefaultWorkspace(pTable)")

            wrk = GetSourceWorkspaceGroupDefaultWorkspace(ptbl:=tbl,
                                                          pSetWorkspaceGroup:=pSetWorkspaceGroup)
            If wrk IsNot Nothing AndAlso wrk.CanUse Then
                If _logger.IsDebugEnabled _
                    Then _logger.Debug("Return wrk = GetSourceWorkspaceGroupDefaultWorkspace(pTable)")
                Return wrk
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("Check GetSourceTableLayoutDefaultWorkspace(pTable)")

            wrk = GetSourceTableLayoutDefaultWorkspace(ptbl:=tbl,
                                                       pSetWorkspaceGroup:=pSetWorkspaceGroup)
            If wrk IsNot Nothing AndAlso wrk.CanUse Then
                If _logger.IsDebugEnabled _
                    Then _logger.Debug("Return wrk = GetSourceTableLayoutDefaultWorkspace(pTable)")
                Return wrk
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("Check GetTargetTableDefaultWorkspace(pTable)")

            wrk = GetTargetTableDefaultWorkspace(ptbl:=tbl,
                                                 pSetWorkspaceGroup:=pSetWorkspaceGroup)
            If wrk IsNot Nothing AndAlso wrk.CanUse Then
                If _logger.IsDebugEnabled Then _logger.Debug("Return wrk = GetTargetTableDefaultWorkspace(pTable)")
                Return wrk
            End If

            If _logger.IsDebugEnabled Then _logger.Debug("GetTargetTableWorkspace(pTable)")

            ' Last resort; its result is returned as is, whether a cached value, a scan result or
            ' Nothing.
            wrk = GetTargetTableWorkspace(pTable:=tbl)
            If _logger.IsDebugEnabled Then _logger.Debug("Return wrk = GetTargetTableWorkspace(pTable)")
            Return wrk
        End If

        If _logger.IsDebugEnabled Then _logger.Debug("pTable.CanRead == False, Return Nothing.")
        Return Nothing
    End Function


    ''' <summary>
    '''     Sets active workspace, table and table-layout.<para />
    '''     Table will  be set if accessible and visible in given workspace.<para />
    '''     Wherease table-layout will only be set if corresponding to table.
    ''' </summary>
    ''' <param name="ptbl">Table</param>
    ''' <param name="pWorkspace">Workspace</param>
    Private Sub SetActiveTable(ptbl As Table,
                               pWorkspace As Workspace)
        ' The workspace is switched even when neither the table nor any master table ends up being
        ' activated below.
        _orgData.Workspaces.ActiveWorkspace = pWorkspace

        ' Uses And, not AndAlso, so both checks run. The table itself is only activated when a
        ' frame in the workspace shows it and some table layout belongs to it.
        If TableVisible(pTable:=ptbl,
                        pWorkspace:=pWorkspace) And TableHasLayout(ptbl:=ptbl) Then
            _orgData.ActiveTable = ptbl
            Exit Sub
        End If

        ' Otherwise it walks up the PrimaryMaster chain to the nearest table that has a layout; if
        ' none exists, the active table is left unchanged.
        Dim tblParentLayout As Table = GetParentTableWithLayout(ptbl:=ptbl)

        If Not tblParentLayout Is Nothing Then
            _orgData.ActiveTable = tblParentLayout
        End If
    End Sub


    ''' <summary>
    ''' Reads the current user's DefaultWorkspaces private property. That value holds one entry per
    ''' line of the form TableName=Workspace, optionally followed by |WorkspaceGroup. The workspace
    ''' is returned only if it exists and CanUse.
    ''' </summary>
    Private Function GetUserDefaultWorkspace(ByVal ptbl As Table, pSetWorkspaceGroup As Boolean) As Workspace
        Dim lCounter As Long
        Dim sWorkspace As String = ""
        Dim sWorkspaceGroup As String = ""

        Dim vData As String()
        Dim vTemp As String()
        Dim usr As Interop.DbServer.User = _orgData.Database.Users.CurrentUser

        If usr.PrivateProperties.IsItem("DefaultWorkspaces") Then
            'Sammle alle Einträge mit dem Namen der Tabelle
            vTemp = Split(usr.PrivateProperties("DefaultWorkspaces").Value, vbNewLine)
            For lCounter = 0 To UBound(vTemp)
                ' Matches on the table name plus "=" so that a table named Order does not match a
                ' line for Orders; only the first matching line is used because of Exit For.
                If Left(vTemp(lCounter), Len(ptbl.Name) + 1) = (ptbl.Name & "=") Then
                    vData = Split(vTemp(lCounter), "|")
                    ' Strips the "Name=" prefix and trims the remainder. For the line
                    ' "Orders=Sales Desk|Main", vData is {"Orders=Sales Desk", "Main"}. Right
                    ' keeps 17 - 6 - 1 = 10 characters, "Sales Desk", and the group becomes "Main"
                    ' untrimmed.
                    sWorkspace = Trim(Right(vData(0), Len(vData(0)) - Len(ptbl.Name) - 1))
                    If UBound(vData) > 0 Then
                        sWorkspaceGroup = vData(1)
                    End If
                    Exit For
                End If
            Next
        End If
        usr = Nothing

        Dim wrk As Workspace
        If _orgData.Workspaces.IsItem(sWorkspace) Then
            If _orgData.Workspaces(sWorkspace).CanUse Then
                'in case this table is never accessed without AddOn user or has no workspace
                wrk = _orgData.Workspaces(sWorkspace)
                ' ContainsKey guards Add, which would throw for a table already cached, so an
                ' earlier cached workspace is kept.
                If Not _tblWorkspacesDict.ContainsKey(ptbl) Then
                    _tblWorkspacesDict.Add(ptbl, _orgData.Workspaces(sWorkspace))
                End If
                ' The group is only activated if it exists and CanUse; see SetWorkspaceGroup.
                If pSetWorkspaceGroup Then SetWorkspaceGroup(sWorkspaceGroup)

                Return wrk
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same line format and rules as GetUserDefaultWorkspace, but read from the Properties of the
    ''' table layout that is active at call time.
    ''' </summary>
    Private Function GetSourceTableLayoutDefaultWorkspace(ByVal ptbl As Table, pSetWorkspaceGroup As Boolean) As Workspace
        Dim lCounter As Long
        Dim sWorkspace As String = ""
        Dim sWorkspaceGroup As String = ""
        Dim vData As String()
        Dim vTemp As String()
        Dim tblLy As TableLayout = _orgData.ActiveTableLayout

        If tblLy.Properties.IsItem("DefaultWorkspaces") Then
            'Sammle alle Einträge mit dem Namen der Tabelle
            vTemp = Split(tblLy.Properties("DefaultWorkspaces").Value, vbNewLine)
            For lCounter = 0 To UBound(vTemp)
                If Left(vTemp(lCounter), Len(ptbl.Name) + 1) = (ptbl.Name & "=") Then
                    vData = Split(vTemp(lCounter), "|")
                    sWorkspace = Trim(Right(vData(0), Len(vData(0)) - Len(ptbl.Name) - 1))
                    If UBound(vData) > 0 Then
                        sWorkspaceGroup = vData(1)
                    End If
                    Exit For
                End If
            Next
        End If
        tblLy = Nothing

        Dim wrk As Workspace
        If _orgData.Workspaces.IsItem(sWorkspace) Then
            If _orgData.Workspaces(sWorkspace).CanUse Then
                wrk = _orgData.Workspaces(sWorkspace)
                If Not _tblWorkspacesDict.ContainsKey(ptbl) Then
                    _tblWorkspacesDict.Add(ptbl, _orgData.Workspaces(sWorkspace))
                End If
                If pSetWorkspaceGroup Then SetWorkspaceGroup(sWorkspaceGroup)

                Return wrk
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Silently does nothing when the group name is unknown or the group cannot be used, so the
    ''' current active group stays.
    ''' </summary>
    Private Sub SetWorkspaceGroup(psWorkspaceGroup As String)
        Dim vWrksGrps As WorkspaceGroups = _orgData.WorkspaceGroups
        If vWrksGrps.IsItem(psWorkspaceGroup) Then
            If vWrksGrps(psWorkspaceGroup).CanUse Then
                vWrksGrps.ActiveWorkspaceGroup = vWrksGrps(psWorkspaceGroup)
            End If
        End If
        vWrksGrps = Nothing
    End Sub

    ''' <summary>
    ''' Same line format and rules as GetUserDefaultWorkspace, read from the Properties of the
    ''' currently active workspace group.
    ''' </summary>
    Private Function GetSourceWorkspaceGroupDefaultWorkspace(ByVal ptbl As Table, pSetWorkspaceGroup As Boolean) As _
        Workspace
        Dim lCounter As Long
        Dim sWorkspace As String = ""
        Dim sWorkspaceGroup As String = ""

        Dim vData As String()
        Dim vTemp As String()
        Dim wrkgrp As WorkspaceGroup = _orgData.WorkspaceGroups.ActiveWorkspaceGroup

        If wrkgrp.Properties.IsItem("DefaultWorkspaces") Then
            'Sammle alle Einträge mit dem Namen der Tabelle
            vTemp = Split(wrkgrp.Properties("DefaultWorkspaces").Value, vbNewLine)
            For lCounter = 0 To UBound(vTemp)
                If Left(vTemp(lCounter), Len(ptbl.Name) + 1) = (ptbl.Name & "=") Then
                    vData = Split(vTemp(lCounter), "|")
                    sWorkspace = Trim(Right(vData(0), Len(vData(0)) - Len(ptbl.Name) - 1))
                    If UBound(vData) > 0 Then
                        sWorkspaceGroup = vData(1)
                    End If
                    Exit For
                End If
            Next
        End If
        wrkgrp = Nothing

        Dim wrk As Workspace
        If _orgData.Workspaces.IsItem(sWorkspace) Then
            If _orgData.Workspaces(sWorkspace).CanUse Then
                wrk = _orgData.Workspaces(sWorkspace)
                If Not _tblWorkspacesDict.ContainsKey(ptbl) Then
                    _tblWorkspacesDict.Add(ptbl, _orgData.Workspaces(sWorkspace))
                End If
                If pSetWorkspaceGroup Then SetWorkspaceGroup(sWorkspaceGroup)

                Return wrk
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the table's own DefaultWorkspace property. It holds a single Workspace|Group value
    ''' with no table-name prefix, and both parts are trimmed, unlike in the line-based readers.
    ''' </summary>
    Private Function GetTargetTableDefaultWorkspace(ByVal ptbl As Table, pSetWorkspaceGroup As Boolean) As Workspace
        Dim sWorkspace As String = ""
        Dim sWorkspaceGroup As String = ""

        Dim vData As String()

        If ptbl.Properties.IsItem("DefaultWorkspace") Then
            vData = Split(ptbl.Properties("DefaultWorkspace").Value, "|")
            sWorkspace = Trim(vData(0))
            If UBound(vData) > 0 Then
                sWorkspaceGroup = Trim(vData(1))
            End If
        End If

        Dim wrk As Workspace
        If _orgData.Workspaces.IsItem(sWorkspace) Then
            If _orgData.Workspaces(sWorkspace).CanUse Then
                wrk = _orgData.Workspaces(sWorkspace)
                If Not _tblWorkspacesDict.ContainsKey(ptbl) Then
                    _tblWorkspacesDict.Add(ptbl, _orgData.Workspaces(sWorkspace))
                End If
                If pSetWorkspaceGroup Then SetWorkspaceGroup(sWorkspaceGroup)

                Return wrk
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The cache is consulted first, so a table seen before returns its stored workspace or a
    ''' stored Nothing without rescanning.
    ''' </summary>
    Private Function GetTargetTableWorkspace(pTable As Table) As Workspace
        If _tblWorkspacesDict.ContainsKey(pTable) Then
            Return _tblWorkspacesDict(pTable)
        End If

        Dim tbl2 As Table

        ' Workspaces show tables through layouts, so a table without a layout is searched for via
        ' its nearest master table that has one.
        If TableHasLayout(ptbl:=pTable) Then
            tbl2 = pTable
        Else
            tbl2 = GetParentTableWithLayout(ptbl:=pTable)
            If tbl2 Is Nothing Then
                ' Caches the miss so later calls return Nothing immediately.
                _tblWorkspacesDict.Add(pTable, Nothing)
                Return Nothing
            End If
        End If

        ' Returns the first usable workspace, in usable group order, whose frames contain the
        ' table; the result is cached under the original table, not tbl2.
        For Each vWrkGrp As WorkspaceGroup In _orgData.WorkspaceGroups
            If vWrkGrp.CanUse Then
                For Each wrk As Workspace In vWrkGrp.Workspaces
                    If wrk.CanUse Then
                        If WorkspaceHasTable(pWorkspaceColumns:=wrk.Columns, pTable:=tbl2) Then
                            _tblWorkspacesDict.Add(pTable, wrk)
                            Return wrk
                        End If
                    End If
                Next
            End If
        Next
        _tblWorkspacesDict.Add(pTable, Nothing)
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search through the columns of a workspace. Table frames are compared by table
    ''' name, and frames of the Columns type are searched recursively through their nested columns.
    ''' </summary>
    Private Function WorkspaceHasTable(ByVal pWorkspaceColumns As WorkspaceColumns, ByVal pTable As Table) _
        As Boolean
        For Each wc As WorkspaceColumn In pWorkspaceColumns
            For Each vFrame As WorkspaceFrame In wc.Frames
                If vFrame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeTable Then
                    If Not vFrame.TableLayout.Table Is Nothing Then
                        If vFrame.TableLayout.Table.Name = pTable.Name Then
                            Return True
                        End If
                    End If
                ElseIf vFrame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeColumns Then
                    If WorkspaceHasTable(vFrame.Columns, pTable) Then
                        Return True
                    End If
                End If
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Same search as WorkspaceHasTable. pWorkspace is typed Object so the recursive call can pass
    ''' a frame and read its Columns late-bound. Without a match the function ends without a Return
    ''' and yields the default False.
    ''' </summary>
    Public Function TableVisible(ByVal pTable As Table, ByVal pWorkspace As Object) As Boolean
        For Each wc As WorkspaceColumn In pWorkspace.Columns
            For Each vFrame As WorkspaceFrame In wc.Frames
                If vFrame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeTable Then
                    If Not vFrame.TableLayout.Table Is Nothing Then
                        If vFrame.TableLayout.Table.Name = pTable.Name Then
                            Return True
                        End If
                    End If
                ElseIf vFrame.Type = OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeColumns Then
                    If TableVisible(pTable, vFrame) Then
                        Return True
                    End If
                End If
            Next
        Next
    End Function


    ''' <summary>
    ''' Compares the layout's table by object reference with Is, not by name.
    ''' </summary>
    Private Function TableHasLayout(ptbl As Table) As Boolean
        For Each tl As TableLayout In _orgData.TableLayouts
            If tl.Table Is ptbl Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Recurses up the PrimaryMaster chain and returns the first ancestor that has a layout, or
    ''' Nothing once a table without a master is reached; ptbl itself is never returned.
    ''' </summary>
    Private Function GetParentTableWithLayout(ptbl As Table) As Table
        If ptbl.PrimaryMaster Is Nothing Then
            Return Nothing
        End If

        If TableHasLayout(ptbl:=ptbl.PrimaryMaster) Then
            Return ptbl.PrimaryMaster
        End If

        Return GetParentTableWithLayout(ptbl.PrimaryMaster)
    End Function
End Class
