' Handles the editing grid on the generated page: deleting the current record or only its detail
' records, toggling its mark, and styling the RadGrid columns from layout definitions. The button
' handlers pass straight to the record routines. Those routines act on the shared _table cursor
' and log or show their own errors. RecordDelete and RecordDeleteDetail share the _alwaysDone
' flag, so only the first of them called on a page instance does any work. radList_ColumnCreated
' styles each bound column from _columnList in creation order through the running _currentColumn
' index, and GetListColumnsForTableLayout builds ListColumn entries from a table-layout XML.
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports log4net
Imports Telerik.Web.UI
Imports braraVio.Web.Resources

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region " Private "

#End Region

#Region " Protected "

    ''' <summary>
    ''' Grid whose ColumnCreated and ItemCommand events are handled below, and which RecordDelete
    ''' and RecordMark rebind after changing the table.
    ''' </summary>
    Protected WithEvents radList As RadGrid

#End Region

#Region " Private Subs "

    ''' <summary>
    ''' Walks the child controls of objectWithControls and, for each control flagged
    ''' USEASDEFAULTVALUE_, adds its value to newValues keyed by field name. Panels are searched
    ''' recursively. A field that is already present keeps its first value, so controls that come
    ''' earlier in the tree win. Controls are matched by their exact runtime type name, so a
    ''' subclass of TextBox or DropDownList falls through every Case and is skipped. Errors are
    ''' caught per control, so one bad control does not stop the walk.
    ''' </summary>
    Private Sub CheckSearchNewDefaultValue(ByVal objectWithControls As Object, ByRef newValues As SortedList(Of String, Object))
        Try
            For Each _control As Object In objectWithControls.controls
                Select Case _control.GetType.ToString
                    Case "System.Web.UI.WebControls.RadioButton"
                        Try
                            If _logger.IsDebugEnabled Then
                                _logger.Debug("Checking RadioButton for SearchNew value")
                            End If
                            Dim _radio As RadioButton = CType(_control, RadioButton)
                            Dim sPropertiesHidden = _radio.Attributes.Item("CustomOptions")
                            ' Radio controls read the flag from CustomOptions through
                            ' DataSupport.IsPropertySet. Drop-down lists and text boxes instead
                            ' check for the text in the upper-cased Properties attribute.
                            If Not String.IsNullOrEmpty(sPropertiesHidden) AndAlso DataSupport.IsPropertySet(sPropertiesHidden, "USEASDEFAULTVALUE_") Then
                                Dim controlName = _radio.Attributes("controlName")
                                Dim fieldName = _radio.Attributes("fieldId")
                                ' The key is the part of fieldId after its first underscore. For
                                ' example, "CUST_Name" becomes "Name", and a fieldId with no
                                ' underscore is used whole.
                                If Not String.IsNullOrEmpty(fieldName) And fieldName.Contains("_") Then fieldName = fieldName.Substring(fieldName.IndexOf("_") + 1)
                                If Not newValues.ContainsKey(fieldName) Then
                                    ' Adds the button's HTML-decoded Text whether or not it is
                                    ' checked. With several flagged buttons on one field, the
                                    ' first one in control order supplies the value.
                                    newValues.Add(fieldName, HttpUtility.HtmlDecode(_radio.Text))
                                    If _logger.IsDebugEnabled Then
                                        _logger.DebugFormat("Found RadioButton with SearchNew value => {0} / {1} / {2}", controlName, fieldName, HttpUtility.HtmlDecode(_radio.Text))
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            If _logger.IsWarnEnabled Then
                                _logger.Warn("Exception while checking radiobutton", ex)
                            End If
                        End Try
                    Case "System.Web.UI.WebControls.RadioButtonList"
                        Try
                            If _logger.IsDebugEnabled Then
                                _logger.Debug("Checking RadioButtonList for SearchNew value")
                            End If
                            Dim _radio As RadioButtonList = CType(_control, RadioButtonList)
                            Dim sPropertiesHidden = _radio.Attributes.Item("CustomOptions")
                            If Not String.IsNullOrEmpty(sPropertiesHidden) AndAlso DataSupport.IsPropertySet(sPropertiesHidden, "USEASDEFAULTVALUE_") Then
                                Dim controlName = _radio.Attributes("controlName")
                                Dim fieldName = _radio.Attributes("fieldId")
                                If Not String.IsNullOrEmpty(fieldName) And fieldName.Contains("_") Then fieldName = fieldName.Substring(fieldName.IndexOf("_") + 1)
                                If Not newValues.ContainsKey(fieldName) Then
                                    ' The list contributes its SelectedValue, which is an empty
                                    ' string when nothing is selected.
                                    newValues.Add(fieldName, HttpUtility.HtmlDecode(_radio.SelectedValue))
                                    If _logger.IsDebugEnabled Then
                                        _logger.DebugFormat("Found RadioButtonList with SearchNew value => {0} / {1} / {2}", controlName, fieldName, HttpUtility.HtmlDecode(_radio.SelectedValue))
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            If _logger.IsWarnEnabled Then
                                _logger.Warn("Exception while checking radiobuttonlist", ex)
                            End If
                        End Try
                    Case "System.Web.UI.WebControls.DropDownList"
                        Try
                            Dim _drop As DropDownList = CType(_control, DropDownList)
                            If _drop.Attributes("Properties").ToUpper.Contains("USEASDEFAULTVALUE_") Then
                                Dim controlName = _drop.Attributes("controlName")
                                Dim fieldName = _drop.Attributes("fieldId")
                                If Not String.IsNullOrEmpty(fieldName) And fieldName.Contains("_") Then fieldName = fieldName.Substring(fieldName.IndexOf("_") + 1)
                                ' A drop-down contributes its Text, which for a DropDownList is
                                ' the selected value.
                                If Not newValues.ContainsKey(fieldName) Then newValues.Add(fieldName, _drop.Text)
                            End If
                        Catch ex As Exception
                            If _logger.IsWarnEnabled Then
                                _logger.Warn("Exception while checking DropDownList", ex)
                            End If
                        End Try
                    Case "System.Web.UI.WebControls.TextBox"
                        Try
                            Dim _text As TextBox = CType(_control, TextBox)
                            If _text.Attributes("Properties").ToUpper.Contains("USEASDEFAULTVALUE_") Then
                                Dim controlName = _text.Attributes("controlName")
                                Dim fieldName = _text.Attributes("fieldId")
                                ' Text boxes take the key from controlName rather than fieldId.
                                ' For example, "txt_City" gives "City". With no underscore,
                                ' IndexOf returns -1, the substring starts at 0, and the whole
                                ' name is kept.
                                If Not String.IsNullOrEmpty(controlName) Then fieldName = controlName.Substring(controlName.IndexOf("_") + 1)
                                If Not newValues.ContainsKey(fieldName) Then
                                    newValues.Add(fieldName, _text.Text)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Case "System.Web.UI.WebControls.Panel"
                        Try
                            ' Recursion into a panel shares the same newValues, so the
                            ' first-value-wins rule spans the whole nested tree.
                            CheckSearchNewDefaultValue(_control, newValues)
                        Catch ex As Exception
                        End Try
                    Case "Telerik.Web.UI.RadMaskedTextBox"
                        Try
                            Dim _text As RadMaskedTextBox = CType(_control, RadMaskedTextBox)
                            If _text.Attributes("Properties").ToUpper.Contains("USEASDEFAULTVALUE_") Then
                                Dim controlName = _text.Attributes("controlName")
                                Dim fieldName = _text.Attributes("fieldId")
                                ' Same key rule as for the TextBox case. A non-empty controlName
                                ' overrides fieldId.
                                If Not String.IsNullOrEmpty(controlName) Then fieldName = controlName.Substring(controlName.IndexOf("_") + 1)
                                If Not newValues.ContainsKey(fieldName) Then
                                    newValues.Add(fieldName, _text.Text)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                End Select
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current record of _table, moves to the first record and rebinds the grid.
    ''' _alwaysDone is set first, so a second delete call on the same page instance does nothing.
    ''' Messages from ApplicationException and COMException are shown to the user as they are. Any
    ''' other exception is logged and replaced by the generic fatal-error text.
    ''' </summary>
    Private Sub RecordDelete(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If Not _alwaysDone Then
                _alwaysDone = True

                If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordDelete called")

                ' Set values
                ViewState.Item("isWrite") = "False"
                ' Leaves new-record mode, and ViewState marks the page as no longer writing,
                ' before the delete starts.
                _newRecord = False

                ' Check if a table is loaded
                If _table Is Nothing Then Throw New ApplicationException(ErrorString.NoTableSelected)

                With _table
                    ' Check if a record is loaded
                    If .Eof Then Throw New ApplicationException(ErrorString.NoRecordSelected)

                    ' The Oid is captured before Delete so the log line can still name the record
                    ' after it is gone.
                    Dim sOid = .RecordOid
                    .Delete()
                    ' Clears the session entry "dt_" plus the active layout, sets the GoTop
                    ' session flag, and then moves the cursor to the top before the grid rebinds.
                    WriteSession("dt_" & _activeLayout, Nothing)
                    WriteSession("GoTop", True)
                    .GoTop()
                    radList.Rebind()

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Record successfully deleted => {0}", sOid)
                End With
            End If

        Catch ex As ApplicationException
            ShowError(ex.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while deleting record", ex)
            If TypeOf (ex) Is COMException Then
                With CType(ex, COMException)
                    ShowError(.Message, Page, False, False)
                End With
            Else
                ShowError(ErrorString.FatalError, Page, False, False)
            End If
        Finally
            ' Runs even when the delete failed, provided a table is loaded. After one second the
            ' client calls SetCurrentTable with the table name. The fixed key "showMeActive" means
            ' ScriptManager registers this block once per request, even if RecordMark also tries
            ' to register it.
            If _table IsNot Nothing Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMeActive", "$(document).ready(function () { setTimeout(""SetCurrentTable('" & _table.Name & "')"",1000); });", True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes only the detail records of the current record, which stays loaded. It also requires
    ''' DetailRecords to be set. It shares the _alwaysDone guard with RecordDelete. Unlike
    ''' RecordDelete, it does not move the cursor, rebind the grid or register the client script. It
    ''' only clears the cached "dt_" session entry.
    ''' </summary>
    Private Sub RecordDeleteDetail(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If Not _alwaysDone Then
                _alwaysDone = True

                If _logger.IsDebugEnabled Then _logger.DebugFormat("RecordDeleteDetail called")

                ' Set values
                ViewState.Item("isWrite") = "False"
                _newRecord = False

                ' Check if a table is loaded
                If _table Is Nothing Then Throw New ApplicationException(ErrorString.NoTableSelected)

                With _table
                    ' Check if a record is loaded
                    If .Eof Then Throw New ApplicationException(ErrorString.NoRecordSelected)
                    ' A record without detail records is reported as an ApplicationException, so
                    ' the user sees the NoDetailRecords text rather than the fatal error.
                    If Not .DetailRecords Then Throw New ApplicationException(ErrorString.NoDetailRecords)

                    .DeleteDetail()
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Detail records for record {0} successfully deleted", .RecordOid)
                    WriteSession("dt_" & _activeLayout, Nothing)

                End With
            End If

        Catch ex As ApplicationException
            ShowError(ex.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while deleting detail records", ex)
            If TypeOf (ex) Is COMException Then
                With CType(ex, COMException)
                    ShowError(.Message, Page, False, False)
                End With
            Else
                ShowError(ErrorString.FatalError, Page, False, False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Flips the mark on the current record. There is no _alwaysDone guard, so each call toggles
    ''' again, and two calls in one request cancel out. Needs a loaded table that is not at Eof.
    ''' </summary>
    Private Sub RecordMark()

        Try
            If _logger.IsDebugEnabled Then _logger.Debug("mark record called")

            ' Check if a table is loaded
            If _table Is Nothing Then Throw New ApplicationException(ErrorString.NoTableSelected)

            ' Check if a record is loaded
            If _table.Eof Then Throw New ApplicationException(ErrorString.NoRecordSelected)

            If _table.Marked Then
                _table.Marked = False
                If _logger.IsDebugEnabled Then _logger.DebugFormat("record unmarked => {0}", _table.RecordOid)
            Else
                _table.Marked = True
                If _logger.IsDebugEnabled Then _logger.DebugFormat("record marked => {0}", _table.RecordOid)
            End If
            ' _override is set before the rebind, as the row-click handler also does.
            _override = True
            radList.Rebind()

        Catch ex As ApplicationException
            ShowError(ex.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while deleting record", ex)
            If TypeOf (ex) Is COMException Then
                With CType(ex, COMException)
                    ShowError(.Message, Page, False, False)
                End With
            Else
                ShowError(ErrorString.FatalError, Page, False, False)
            End If
        Finally
            ' Same delayed SetCurrentTable script as in RecordDelete, registered under the same
            ' key.
            If _table IsNot Nothing Then ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMeActive", "$(document).ready(function () { setTimeout(""SetCurrentTable('" & _table.Name & "')"",1000); });", True)
        End Try

    End Sub

#End Region

#Region " Protected Subs "

    ''' <summary>
    ''' Each button handler hands its work to a record routine. The outer catch only sees exceptions
    ''' that escape that routine's own handling.
    ''' </summary>
    Protected Sub btnNewDS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewDS.Click
        Try
            RecordNew(sender, e)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception", ex)
        End Try
    End Sub

    Protected Sub btnDelDS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelDS.Click
        Try
            RecordDelete(sender, e)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Save is called with the page itself as sender and no event arguments, not with the button's
    ''' sender and e.
    ''' </summary>
    Protected Sub btnSaveDS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveDS.Click
        Try
            RecordSave(Me, Nothing)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while saving record", ex)
        End Try
    End Sub

    Protected Sub btnMarkDS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkDS.Click
        Try
            RecordMark()
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while marking record", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called once per column as the grid builds it. The two __Org_ columns are hidden, the "is
    ''' Marked" column gets an icon header, and each visible bound column copies its text,
    ''' alignment, width and font from _columnList(_currentColumn).
    ''' </summary>
    Private Sub radList_ColumnCreated(ByVal sender As Object, ByVal e As GridColumnCreatedEventArgs) Handles radList.ColumnCreated
        Try
            Dim _column As GridColumn = e.Column
            If _column.HeaderText = "__Org_RecordNo" Then
                'Column heading as specified in datamanager
                _column.Visible = False
                ' Exit Try leaves only this first Try, so the styling block below still runs for
                ' the hidden column.
                Exit Try
            ElseIf _column.HeaderText = "__Org_RecordOid" Then
                _column.Visible = False
            End If

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while updating newly created column", ex)
        End Try

        Try
            If e.Column.HeaderText = "is Marked" Then
                e.Column.HeaderText = String.Empty
                e.Column.HeaderImageUrl = "Library/Images/Icons/marked.gif"
                e.Column.HeaderStyle.VerticalAlign = VerticalAlign.Middle
                e.Column.HeaderStyle.Width = Unit.Pixel(17)
                ' The Finally block still runs after Exit Sub and turns the emptied header into
                ' "&nbsp;", so the header cell is not blank text beside the image.
                Exit Sub
            Else
                ' Hidden bound columns get no styling but still advance _currentColumn below. For
                ' example, if the first two bound columns are the hidden __Org_ ones, the first
                ' visible bound column reads _columnList(2). The "is Marked" column exits earlier
                ' and does not advance the index.
                If e.Column.Visible AndAlso e.Column.ColumnType = "GridBoundColumn" Then
                    Dim oldColumn As ListColumn = _columnList.Item(_currentColumn)
                    e.Column.HeaderText = oldColumn.HeaderText
                    e.Column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
                    e.Column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
                    e.Column.HeaderStyle.Width = Unit.Parse(oldColumn.Width)
                    e.Column.ItemStyle.Width = Unit.Parse(oldColumn.Width)
                    Try
                        ' Pads both widths by 7 pixels. For example, a layout width of "80px"
                        ' parses to 80, becomes "87", and Unit.Parse reads a bare number as 87
                        ' pixels. If this padding fails, the unpadded width from the lines above
                        ' stays.
                        e.Column.HeaderStyle.Width = Unit.Parse(e.Column.HeaderStyle.Width.Value + 7)
                        e.Column.ItemStyle.Width = Unit.Parse(e.Column.ItemStyle.Width.Value + 7)
                    Catch ex As Exception
                    End Try

                    If Not oldColumn.DefaultFont Then
                        e.Column.HeaderStyle.Font.Bold = oldColumn.Font.Bold
                        e.Column.HeaderStyle.Font.Italic = oldColumn.Font.Italic
                        e.Column.HeaderStyle.Font.Underline = oldColumn.Font.Underline
                        e.Column.HeaderStyle.Font.Name = oldColumn.Font.Family
                        ' The layout stores the colour as a Win32 COLORREF, with red in the low
                        ' byte, so FromWin32(255) gives red. The ToHtml and FromHtml round trip
                        ' then yields the colour assigned to ForeColor.
                        e.Column.HeaderStyle.ForeColor = Drawing.ColorTranslator.FromHtml(Drawing.ColorTranslator.ToHtml(Drawing.ColorTranslator.FromWin32(oldColumn.Font.Color)))
                        e.Column.ItemStyle.Font.Bold = oldColumn.Font.Bold
                        e.Column.ItemStyle.Font.Italic = oldColumn.Font.Italic
                        e.Column.ItemStyle.Font.Underline = oldColumn.Font.Underline
                        e.Column.ItemStyle.Font.Name = oldColumn.Font.Family
                        e.Column.ItemStyle.ForeColor = Drawing.ColorTranslator.FromHtml(Drawing.ColorTranslator.ToHtml(Drawing.ColorTranslator.FromWin32(oldColumn.Font.Color)))
                    End If

                    oldColumn = Nothing
                End If
            End If

            ' The index advances for every bound column, visible or not, which keeps it aligned
            ' with the order of _columnList.
            If e.Column.ColumnType = "GridBoundColumn" Then _currentColumn = _currentColumn + 1

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while updating font properties for newly created column", ex)
        Finally
            ' The Finally clause runs on every path, including the Exit Sub for the marked column.
            ' It turns an empty header into a non-breaking space.
            If String.IsNullOrEmpty(e.Column.HeaderText) Then e.Column.HeaderText = "&nbsp;"
        End Try


    End Sub

    ''' <summary>
    ''' Reads a table-layout XML and appends one ListColumn for each column node that has a
    ''' ParserRequest or a Field. Nodes with neither are skipped. The column nodes are the children
    ''' of the root's second child node. Every attribute read below must exist, so a node missing
    ''' one throws. The load then stops, but columns already added stay in list.
    ''' </summary>
    Private Sub GetListColumnsForTableLayout(ByVal tableLayout As String, ByRef list As List(Of ListColumn), ByVal isSearch As Boolean)

        Try
            ' The layout path is derived from the config path. For example, ".../config.xml"
            ' becomes ".../TableLayouts/Orders.xml" for layout "Orders".
            Dim _tableLayoutFile As String = _fullConfigFile.Replace("config.xml", "TableLayouts/" & tableLayout & ".xml")
            Dim xTable As String = String.Empty

            Dim xDoc As System.Xml.XmlDocument
            If _isGeneric Then
                xDoc = LoadXmlDocumentFromFile(_tableLayoutFile)
            Else
                xDoc = New System.Xml.XmlDocument
                ' This branch reads the Static2 global resource under tableLayout instead of the
                ' file path.
                xDoc.LoadXml(GetGlobalResourceObject("Static2", tableLayout))
            End If

            If xDoc IsNot Nothing Then

                ' This table name is used only for columns defined by Field, not for those defined
                ' by ParserRequest.
                xTable = xDoc.DocumentElement.Attributes("TableName").Value

                Dim _counter As Integer = 0

                For Each _node As System.Xml.XmlNode In xDoc.DocumentElement.ChildNodes(1).ChildNodes

                    Dim _field As String = _node.Attributes("Field").Value
                    Dim _request As String = _node.Attributes("ParserRequest").Value
                    Dim _headerText As String = _node.Attributes("HeaderText").Value
                    Dim _name As String = _node.Attributes("Name").Value
                    Dim _fontPrq As String = _node.Attributes("FontPrq").Value
                    Dim _align As String = _node.Attributes("Align").Value
                    Dim _width As String = _node.Attributes("Width").Value
                    Dim _imageList As String = _node.Attributes("ImageList").Value
                    ' The attribute text goes through VB's Boolean conversion, so "True" and
                    ' "False" work, and other text throws and ends the load.
                    Dim _defaultFont As Boolean = _node.Attributes("DefaultFont").Value
                    Dim _properties As String = _node.Attributes("CustomOptions").Value

                    Dim _font As New BaseFont

                    ' The index counts every column node, including skipped ones. It therefore
                    ' records the node's position in the layout, not its position in list.
                    Dim _fontIndex As Integer = _counter
                    _counter = _counter + 1

                    If Not _defaultFont Then
                        ' Font details come from the attributes of the node's first child. They
                        ' are read only when the column does not use the default font.
                        For Each _attribute As System.Xml.XmlAttribute In _node.ChildNodes.Item(0).Attributes
                            Select Case _attribute.Name
                                Case "FaceName"
                                    _font.Family = _attribute.Value
                                Case "Bold"
                                    _font.Bold = _attribute.Value
                                Case "Color"
                                    _font.Color = _attribute.Value
                                Case "Italic"
                                    _font.Italic = _attribute.Value
                                Case "Size"
                                    _font.Size = _attribute.Value
                                Case "Underline"
                                    _font.Underline = _attribute.Value
                            End Select
                        Next
                    End If

                    ' ParserRequest takes precedence over Field. A node that has both becomes a
                    ' parser column.
                    If Not String.IsNullOrEmpty(_request) Then
                        Dim listColumn As New ListColumn
                        listColumn.FontParserRequest = _fontPrq
                        listColumn.ParserRequest = _request
                        listColumn.HeaderText = _headerText
                        listColumn.Align = _align
                        listColumn.Width = _width
                        listColumn.ImageList = _imageList
                        listColumn.DefaultFont = _defaultFont
                        listColumn.Properties = _properties
                        listColumn.Font = _font
                        listColumn.Index = _fontIndex
                        ' A quoted request of the form table_field is split at its first
                        ' underscore. For example, the quoted ORDERS_Date becomes Table "ORDERS"
                        ' and Field "Date" once the quotes are removed.
                        If _request.StartsWith("""") AndAlso _request.Contains("_") Then
                            _request = _request.Replace("""", "")
                            listColumn.Table = _request.Substring(0, _request.IndexOf("_"))
                            listColumn.Field = _request.Substring(_request.IndexOf("_") + 1)
                        End If
                        ' The entry is skipped when List.Contains, using ListColumn's equality,
                        ' finds it already in the list.
                        If Not list.Contains(listColumn) Then list.Add(listColumn)
                    ElseIf Not String.IsNullOrEmpty(_field) Then
                        Dim listColumn As New ListColumn
                        listColumn.Table = xTable
                        listColumn.ParserRequest = String.Empty
                        listColumn.HeaderText = _headerText
                        listColumn.Field = _field
                        listColumn.FontParserRequest = _fontPrq
                        listColumn.Align = _align
                        listColumn.Width = _width
                        listColumn.ImageList = _imageList
                        listColumn.DefaultFont = _defaultFont
                        listColumn.Properties = _properties
                        listColumn.Font = _font
                        listColumn.Index = _fontIndex
                        If Not list.Contains(listColumn) Then list.Add(listColumn)
                    End If
                Next

                xDoc = Nothing
            End If

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while getting list columns", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only RowClick is handled. It selects the clicked row, sets _override, and clears the write
    ''' and duplicate flags while setting isNew to "False". The flags are updated under a lock on
    ''' ViewState.
    ''' </summary>
    Private Sub radList_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles radList.ItemCommand
        Dim sCommand As String = String.Empty

        ' A row click selects the row and resets the isWrite, isNew and isDuplicate flags kept in ViewState.
        If e.CommandName = "RowClick" Then
            _override = True
            e.Item.Selected = True

            SyncLock Me.ViewState
                Me.ViewState.Item("isWrite") = Nothing
                Me.ViewState.Item("isNew") = "False"
                Me.ViewState.Item("isDuplicate") = Nothing
            End SyncLock

        End If

    End Sub

#End Region


End Class
End Namespace
