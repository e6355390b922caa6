' Moves values between the current record of the shared _table cursor and the page's web controls:
' it fills date and date-time pickers and labels from field values, parser-request defaults and
' evaluated expressions, and it writes text boxes back on save. Each bound control carries its
' field name in a "fieldId" attribute. ViewState("isNew"), _newRecord and an override flag decide
' whether a picker shows the stored value, is reset to a default, or is disabled. Panels and
' multipage views pass their children back to FillControlsWithData, so filling recurses through
' the control tree. The fill helpers log and swallow their exceptions, while the textbox saver
' logs and rethrows.
Imports System.Web.UI.WebControls
Imports braraVio.Web.braraVio_WEBShared
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports braraVio.Interop.DbServer
Imports System.Linq
Imports Telerik.Web.UI
Imports log4net
Imports System.Drawing
Imports Telerik.Web.UI.ComboBox

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region " members "

    ''' <summary>
    ''' Holds markers of the form "##&lt;control ID&gt;##" for the controls that changed.
    ''' SaveControlTextbox only updates a field outside insert mode when its textbox ID appears
    ''' here. For example, "##txtName####txtCity##" lets txtCity be saved.
    ''' </summary>
    Protected WithEvents changedFields As Global.System.Web.UI.WebControls.HiddenField

#End Region


#Region " datepicker "
    ''' <summary>
    ''' Fills a datepicker control with value
    ''' </summary>
    ''' <param name="control">Object with datepicker control</param>
    ''' <param name="override">Override value of control / reset field values</param>
    ''' <param name="valueMode">Evaluation mode for values</param>
    ''' <remarks></remarks>
    Public Sub FillControlDatePicker(control As RadDatePicker, [override] As Boolean, valueMode As OrgDbFieldEvalModesEnum, objectWithControls As Object)
        ' Any exception, including a failed conversion of an evaluated default into a date, is
        ' logged here. The remaining steps, such as the enable decision and the 1899 check, are
        ' then skipped for this control.
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Filling datepicker control with data from table")

            With control
                ' The picker must carry a "fieldId" attribute that names a field of _table; every
                ' later lookup goes through it.
                Dim fieldId As String = .Attributes("fieldId")
                Dim controlName As String = .Attributes("controlName")

                With _table
                    ' This branch handles an existing record positioned on a row. Because "And"
                    ' does not short-circuit, both Eof and the ViewState comparison are always
                    ' evaluated.
                    If Not .Eof And Me.ViewState("isNew") = "False" Then

                        ' Fields flagged NoInput or NoUpdate are locked here. The final block
                        ' below can re-enable them only when the page is not in the "False" state.
                        If .Fields(fieldId).NoInput OrElse .Fields(fieldId).NoUpdate Then
                            control.Enabled = False
                        End If

                        If Me.ViewState("isNew") = "True" Then
                            If Not Me.ViewState("NewError") Then
                                control.SelectedDate = Nothing
                            End If

                        Else
                            ' Shows the stored field value, formatted according to valueMode.
                            control.SelectedDate = .Fields(fieldId).SpecialValue(valueMode)
                        End If

                    Else

                        ' Reset happens only on first load, for a new record, or when the caller
                        ' forces an override. Otherwise a postback keeps whatever the picker
                        ' already holds.
                        If Not Page.IsPostBack Or _newRecord Or [override] Then
                            control.SelectedDate = Nothing

                            ' A default comes only from a parser request with a non-empty
                            ' expression. Without one, the picker stays empty after the reset.
                            If _table.Fields(fieldId).DefaultValuePrq IsNot Nothing Then
                                Dim prqValue As String = _table.Fields(fieldId).DefaultValuePrq.Expression
                                If Not String.IsNullOrEmpty(prqValue) Then
                                    Dim value As String = _table.Fields(fieldId).DefaultValuePrq.Evaluate(valueMode)
                                    ' The evaluated string is converted implicitly to a date. A
                                    ' text that cannot be converted raises an exception, which is
                                    ' handled by the outer catch.
                                    control.SelectedDate = value
                                End If
                            End If
                        End If
                    End If

                    ' This decision runs after the value is set, so it has the final say. An
                    ' existing record with no current row ends disabled and empty. Otherwise the
                    ' picker is enabled for new records, or for fields without NoInput or
                    ' NoUpdate. ViewState("isNew") must be present, because ToString on a missing
                    ' entry throws.
                    If .Eof And ViewState("isNew").ToString = "False" Then
                        control.Enabled = False
                        control.SelectedDate = Nothing
                    ElseIf ViewState("isNew").ToString <> "False" OrElse Not (.Fields(fieldId).NoInput OrElse .Fields(fieldId).NoUpdate) Then
                        control.Enabled = True
                    End If

                End With

                ' A value equal to 30 December 1899 is shown as an empty picker.
                If control.SelectedDate = New DateTime(1899, 12, 30) Then
                    control.SelectedDate = Nothing
                End If
            End With

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while filling date picker with data", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Checks if a prq was found. To hide controls readonly etc.
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="valueMode"></param>
    ''' <remarks></remarks>
    Private Sub CheckViewstateParserRequest(control As Object, valueMode As OrgDbFieldEvalModesEnum)
        ' The control is late-bound, so any control exposing Attributes, Enabled and Visible works
        ' here.
        Try
            ' The attribute holds a parser expression whose result is a numeric display mode.
            Dim prqString As String = control.Attributes("ViewStateParserRequest")

            If Not String.IsNullOrEmpty(prqString) Then
                Dim tmpPrq As ParserRequest = _database.Parser.CreateRequest(prqString)
                ' The result must convert to an Integer. A non-numeric result throws and is only
                ' logged.
                Dim value As Integer = tmpPrq.Evaluate(valueMode)

                ' A result of 1 disables the control, 2 hides it and 0 shows it. Any other number
                ' leaves the control unchanged. A control disabled by 1 is not re-enabled here by
                ' a 0.
                If value = 1 Then
                    control.Enabled = False
                ElseIf value = 2 Then
                    control.Visible = False
                ElseIf value = 0 Then
                    control.Visible = True
                End If

            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while checking viewstate prq", ex)
        End Try

    End Sub

#Region "Telerik ctrl Reader"

    ''' <summary>
    ''' Fills a date- and timepicker control with value
    ''' </summary>
    ''' <param name="control">Object with date- and timepicker control</param>
    ''' <param name="override">Override value of control / reset field values</param>
    ''' <param name="valueMode">Evaluation mode for values</param>
    ''' <remarks></remarks>
    Private Sub FillControlDateTimePicker(control As RadDateTimePicker, [override] As Boolean, valueMode As OrgDbFieldEvalModesEnum, objectWithControls As Object)
        ' Follows the same steps as FillControlDatePicker for a RadDateTimePicker. A change to one
        ' method's state rules should be mirrored in the other so both pickers behave alike.
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Filling datetime picker control with data from table")

            With control
                Dim fieldId As String = .Attributes("fieldId")
                Dim controlName As String = .Attributes("controlName")

                With _table
                    If Not .Eof And Me.ViewState("isNew") = "False" Then

                        If .Fields(fieldId).NoInput OrElse .Fields(fieldId).NoUpdate Then
                            control.Enabled = False
                        End If

                        If Me.ViewState("isNew") = "True" Then
                            If Not Me.ViewState("NewError") Then
                                control.SelectedDate = Nothing
                            End If

                        Else
                            control.SelectedDate = .Fields(fieldId).SpecialValue(valueMode)
                        End If

                    Else

                        ' Reset and default evaluation run only on first load, for a new record,
                        ' or on override. The default string is converted implicitly to the
                        ' picker's date value.
                        If Not Page.IsPostBack Or _newRecord Or [override] Then
                            control.SelectedDate = Nothing

                            If _table.Fields(fieldId).DefaultValuePrq IsNot Nothing Then
                                Dim prqValue As String = _table.Fields(fieldId).DefaultValuePrq.Expression
                                If Not String.IsNullOrEmpty(prqValue) Then
                                    Dim value As String = _table.Fields(fieldId).DefaultValuePrq.Evaluate(valueMode)
                                    control.SelectedDate = value
                                End If
                            End If

                        End If
                    End If

                    ' As in the date picker, this final block decides Enabled after the value is
                    ' set. It requires ViewState("isNew") to exist.
                    If .Eof And ViewState("isNew").ToString = "False" Then
                        control.Enabled = False
                        control.SelectedDate = Nothing
                    ElseIf ViewState("isNew").ToString <> "False" OrElse Not (.Fields(fieldId).NoInput OrElse .Fields(fieldId).NoUpdate) Then
                        control.Enabled = True
                    End If

                End With

                ' As in the date picker, a value equal to 30 December 1899 is shown as an empty
                ' picker.
                If control.SelectedDate = New DateTime(1899, 12, 30, 0, 0, 0) Then
                    control.SelectedDate = Nothing
                End If

            End With

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while filling date picker with data", ex)
        End Try
    End Sub

#End Region


#Region " reader "

    ''' <summary>
    ''' Fill all kind of fields with data
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="override"></param>
    ''' <param name="valueMode"></param>
    ''' <remarks></remarks>
    Private Sub FillControlLabel(control As Label, [override] As Boolean, valueMode As OrgDbFieldEvalModesEnum)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Filling label control with data from table")

            With control
                ' Label text is a template, either "prq:<expr>" or "iml_<list>_prq:<expr>". Any
                ' other text is left as is, except that empty text still becomes &nbsp;.
                If .Text.StartsWith("iml_") OrElse .Text.StartsWith("prq:") Then
                    ' Only templated labels are evaluated. Plain label text skips straight to the
                    ' &nbsp; check at the end.
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Label is with imagelist and/or parser request => {0}", .Text)

                    Dim iml As String = String.Empty

                    If .Text.StartsWith("iml_") Then
                        If _logger.IsDebugEnabled Then _logger.Debug("Label is with imagelist")

                        ' Extracts the list name up to the next underscore. For
                        ' "iml_status_prq:Field", Substring(4) is "status_prq:Field", IndexOf("_")
                        ' is 6, and iml becomes "status". Without a second underscore, IndexOf
                        ' returns -1, Substring throws, and the outer catch leaves the label text
                        ' as it is.
                        iml = .Text.Substring(4, .Text.Substring(4).IndexOf("_"))
                        ' Strips the list prefix, so "iml_status_prq:Field" becomes "prq:Field"
                        ' and both template forms share the next step.
                        .Text = .Text.Replace("iml_" & iml & "_", "")
                    End If

                    ' Drops the four-character "prq:" prefix, leaving the expression, for example
                    ' "Field".
                    Dim str As String = .Text.Substring(4)

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Creating prq with value => {0}", str)

                    ' The expression is HTML-decoded first, because label text may hold
                    ' entity-encoded characters such as &amp; that the parser must see as plain
                    ' characters.
                    Dim p As ParserRequest = _database.Parser.CreateRequest("" & HttpUtility.HtmlDecode(str) & "")
                    Dim v As String = String.Empty

                    ' If evaluation fails, v stays empty and the label falls through to the text
                    ' branch, ending as &nbsp;.
                    Try
                        v = p.Evaluate(valueMode).ToString
                    Catch ex As Exception
                        .Text = "&nbsp;"
                    End Try

                    ' A COM result shows as "System.__ComObject" when converted to a string. This
                    ' is how a document-valued expression is recognised. The expression is then
                    ' evaluated a second time to get the object itself.
                    If v = "System.__ComObject" Then
                        Try
                            If _logger.IsDebugEnabled Then _logger.Debug("Creating document preview")

                            Dim doc As Document = p.Evaluate(valueMode)

                            ' A document with text is rendered as HTML-encoded text with line
                            ' feeds turned into <br /> and a scrollable overflow. Office documents
                            ' instead get a fixed German message.
                            If Not String.IsNullOrEmpty(doc.Text) Then
                                If doc.UserType.Contains("Microsoft Office") Then
                                    If _logger.IsDebugEnabled Then _logger.Debug("Ignoring Microsoft Office product")
                                    .Text = "Microsoft Office Vorschau nicht verfügbar."
                                Else
                                    If _logger.IsDebugEnabled Then _logger.Debug("Displaying text value for document")

                                    .Text = HttpUtility.HtmlEncode(doc.Text).Replace(vbLf, "<br />")
                                    .Style.Add("overflow", "auto")
                                End If
                            ElseIf Not doc.IsUrl Then
                                If doc.Type = OrgDbDocTypesEnum.orgLinkedDoc Then
                                    If _logger.IsDebugEnabled Then _logger.Debug("Ignoring linked document")

                                    .Text = "Linked documents are not supported."
                                Else
                                    Dim file As String = doc.PackedFileName

                                    ' The extension check is case-insensitive, so "photo.PNG"
                                    ' counts as an image.
                                    If file.ToLower.EndsWith(".jpg") OrElse file.ToLower.EndsWith(".png") OrElse file.ToLower.EndsWith(".gif") Then
                                        If _logger.IsDebugEnabled Then _logger.Debug("Display document image")

                                        Dim fi As New IO.FileInfo(file)
                                        ' The cache file is named after the document's record OID
                                        ' plus the original extension, with its case kept. For
                                        ' example, OID 42 and "photo.PNG" give "42.PNG" under the
                                        ' Cache folder.
                                        Dim newFile As String = doc.RecordOid & fi.Extension
                                        Dim fullQualifiedFileName As String = Server.MapPath("Cache/" & newFile)

                                        If IO.File.Exists(fullQualifiedFileName) Then
                                            Dim finfo As New IO.FileInfo(fullQualifiedFileName)

                                            ' The cached copy is rewritten when its last write
                                            ' time differs from the document's modification time,
                                            ' compared as strings.
                                            If finfo.LastWriteTime.ToString <> doc.ModificationTime.ToString Then
                                                'Resave File, date has changed
                                                doc.SaveAs(fullQualifiedFileName, OrgDbDocSaveAsEnum.orgSaveAsTemp)
                                            End If
                                        Else
                                            doc.SaveAs(fullQualifiedFileName, OrgDbDocSaveAsEnum.orgSaveAsTemp)
                                        End If

                                        ' The image takes the label's inline width and height
                                        ' styles, so the label's layout size controls the preview
                                        ' size.
                                        .Text = "<img style=""width:" & .Style("width") & "; height:" & .Style("height") & ";"" border=""0"" src=""Cache/" & newFile & """ />"
                                    Else
                                        If _logger.IsDebugEnabled Then _logger.Debug("Ignoring unsupported document")

                                        .Text = "Unsupported document"
                                    End If
                                End If
                            End If


                        Catch ex As Exception
                            ' Failures in the document path are logged as warnings. The label
                            ' keeps its "prq:" text, which is cleared below.
                            If _logger.IsWarnEnabled Then _logger.Warn("error on evaluating label prq to document", ex)
                        End Try
                    Else
                        Dim imagePath As String = String.Empty
                        Dim sysImagePath As String = String.Empty

                        If Not String.IsNullOrEmpty(iml) Then
                            Dim path As String = String.Empty
                            ' _layoutPath must contain "\Templates\". Otherwise oldpath(1) is out
                            ' of range and the outer catch ends the fill. For
                            ' "C:\site\Templates\Default", oldpath(1) is "Default".
                            Dim oldpath As String() = Split(_layoutPath, "\Templates\")

                            path = "Templates/" & oldpath(1) & "/ImageLists/" & iml & "_"

                            ' With iml "status" and value "3", the template image is
                            ' "Templates/Default/ImageLists/status_3.png". The fallback is
                            ' "Library/Images/ImageList/status_3.png". The template-specific image
                            ' is preferred when it exists on disk.
                            imagePath = path & v & ".png"
                            sysImagePath = "Library/Images/ImageList/" & iml & "_" & v & ".png"
                        End If

                        If Not String.IsNullOrEmpty(imagePath) AndAlso IO.File.Exists(Server.MapPath(imagePath)) Then
                            .Text = "<img alt=""" & HttpUtility.HtmlEncode(v) & """ border=""0"" src=""" & imagePath & """ />"
                        ElseIf Not String.IsNullOrEmpty(sysImagePath) AndAlso IO.File.Exists(Server.MapPath(sysImagePath)) Then
                            .Text = "<img alt=""" & HttpUtility.HtmlEncode(v) & """ border=""0"" src=""" & sysImagePath & """ />"
                        Else
                            ' When no image file exists, or no list is given, the value is shown
                            ' as encoded text with line breaks.
                            Dim tmpLabel As String = HttpUtility.HtmlEncode(v).Replace(vbLf, "<br />")

                            Try
                                ' A value starting with "&" loses the ampersand and gets its next
                                ' character underlined, so "&Save" shows as "<u>S</u>ave". A bare
                                ' "&" makes Substring throw; the error is swallowed and the label
                                ' ends up empty, which then becomes &nbsp;.
                                If tmpLabel.StartsWith("&amp;") Then
                                    ' Five characters are removed because the ampersand is encoded
                                    ' as "&amp;" at this point.
                                    tmpLabel = tmpLabel.Substring(5)
                                    tmpLabel = "<u>" & tmpLabel.Substring(0, 1) & "</u>" & tmpLabel.Substring(1)
                                End If
                            Catch ex As Exception

                            End Try

                            .Text = tmpLabel
                        End If
                    End If

                    ' Clears any label that still holds an unevaluated "prq:" template, such as
                    ' one left by a failed document evaluation.
                    If Left(.Text.Trim, 4) = "prq:" Then
                        .Text = String.Empty
                    End If
                End If

                ' An empty label becomes a non-breaking space, so it still renders with content.
                If String.IsNullOrEmpty(control.Text) Then
                    control.Text = "&nbsp;"
                End If

            End With

        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling label control", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills control panel with values
    ''' </summary>
    ''' <param name="webControl">Control with values</param>
    ''' <remarks></remarks>
    Private Sub FillControlPanel(webControl As Object)
        Try
            ' DirectCast throws for anything that is not a Panel. The error is only logged, and
            ' the panel's children stay unfilled.
            Dim control = DirectCast(webControl, Panel)

            ' Recursion back into the generic filler, using the page-level _override rather than a
            ' parameter.
            FillControlsWithData(control, _override)

        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling panel with data", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the page views of a RadMultiPage control with values
    ''' </summary>
    ''' <param name="webControl"></param>
    ''' <remarks></remarks>
    Private Sub FillControlRadMultiPage(webControl As Object)
        Try
            Dim control = DirectCast(webControl, RadMultiPage)

            ' Each page view is filled, including views that are not selected, so switching tabs
            ' shows already-loaded values.
            For Each rPV As RadPageView In control.PageViews
                FillControlsWithData(rPV, _override)
            Next
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling telerik multipage with data", ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Copies field values stored in session under "NewValues" into the matching fields of _table.
    ''' They are written in the sorted key order of the SortedList.
    ''' </summary>
    Private Sub SetSearchNewDefaultValues()
        Try
            If Not ReadSession("NewValues") Is Nothing Then
                Dim fieldvalues As SortedList(Of String, Object) = CType(ReadSession("NewValues"), SortedList(Of String, Object))
                For Each fieldname As String In fieldvalues.Keys
                    Try
                        ' A failure on one field, such as an unknown name or a rejected value, is
                        ' logged at debug level and the loop continues with the next key.
                        If Not _table.Fields(fieldname) Is Nothing Then
                            _table.Fields(fieldname).Value = fieldvalues(fieldname)

                            If _logger.IsDebugEnabled Then _logger.DebugFormat(">> SetSearchNewDefaultValues: Field {0} / Value {1}", fieldname, fieldvalues(fieldname))

                        End If
                    Catch ex As Exception
                        If _logger.IsDebugEnabled Then _logger.DebugFormat(">> SetSearchNewDefaultValues: Field {0} not found", fieldname)
                    End Try
                Next
            End If
        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception in SetSearchNewDefaultValues", ex)
        End Try
    End Sub


    ''' <summary>
    ''' The shared write path used by the savers. It records a new value in the current _table row
    ''' and swallows errors after logging them, so callers are not told when a write fails.
    ''' </summary>
    Private Sub WriteValueToField(fieldName As String, value As Object)

        Try
            ' Nothing is turned into an empty string, so the field never receives a null.
            If value Is Nothing Then
                value = String.Empty
            End If

            ' The arguments are built only when debug logging is on. The old value's ToString must
            ' then succeed for the write below to be reached.
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Field: {0} / NewValue: {1} / OldValue: {2}", fieldName, value.ToString(), _table.Fields(fieldName).Value.ToString)

            _table.Fields(fieldName).Value = value
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal(String.Format("Exception while allocating object value to field => {0} / value => {1}", fieldName, value.ToString()), ex)
        End Try
    End Sub

#Region " save "

#Region " control savers "

    ''' <summary>
    ''' Save value from textbox controls
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="isInsert"></param>
    ''' <remarks></remarks>
    Private Sub SaveControlTextbox(control As TextBox, isInsert As Boolean, dr As DataRow)
        ' Writes a textbox's decoded text into its bound _table field, and into a matching DataRow
        ' column when one is given. The guards run in order: no binding, unusable control, missing
        ' or read-only field, then insert or update rules.
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Try saving values from TextBox")
            With _table

                Dim textBox As TextBox = control

                Dim fieldId As String = textBox.Attributes("fieldId")

                If String.IsNullOrEmpty(fieldId) Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No fieldId found. Continue with next control.")

                    Exit Sub
                Else
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("FieldId => {0}", fieldId)
                End If

                ' Disabled, read-only or hidden textboxes are never saved, even if their text
                ' changed on the client.
                If Not textBox.Enabled OrElse textBox.ReadOnly OrElse Not textBox.Visible Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Textbox is read-only ({0}), not enabled ({1}) or invisible ({2}). Continue with next control.", textBox.ReadOnly.ToString(), textBox.Enabled.ToString(), textBox.Visible.ToString())

                    Exit Sub
                End If

                If .Fields(fieldId) Is Nothing OrElse Not .Fields(fieldId).CanWrite Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Field doesnt exists or is not writable. Continue with next control.")

                    Exit Sub
                End If

                If _logger.IsDebugEnabled Then _logger.Debug("Try checking for writeable for insert/update mode.")

                Dim canWrite As Boolean = False

                ' On insert every writable field is saved. On update, fields flagged NoUpdate are
                ' skipped.
                If isInsert Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Insertmode => Write enabled.")
                    canWrite = True
                ElseIf Not isInsert AndAlso Not .Fields(fieldId).NoUpdate Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No Insertmode and NoUpdate = False => Write enabled.")
                    canWrite = True
                End If

                If canWrite Then
                    Dim changedFields As String = Me.changedFields.Value

                    ' Outside insert mode, only textboxes listed in the changedFields hidden field
                    ' are written. Unchanged fields therefore keep their stored values.
                    If changedFields.Contains("##" & textBox.ID & "##") OrElse isInsert Then
                        If isInsert Then
                            ' On insert, the first textbox bound to a field wins. Later textboxes
                            ' with the same fieldId are ignored for the rest of the save, as long
                            ' as _fieldAlready is not cleared.
                            If _fieldAlready.Contains(fieldId) Then
                                Exit Sub
                            Else
                                _fieldAlready.Add(fieldId)
                            End If
                        End If

                        ' Decoding reverses HTML entities in the posted text, so "&amp;" is stored
                        ' as "&".
                        Dim strWriteField As String = HttpUtility.HtmlDecode(textBox.Text)

                        WriteValueToField(fieldId, strWriteField)

                        Try
                            ' The DataRow column is named "<table name>_<fieldId>". A missing
                            ' column makes the indexer throw, which is only logged as a warning.
                            If dr IsNot Nothing AndAlso dr(.Name & "_" & fieldId) IsNot Nothing Then
                                dr(.Name & "_" & fieldId) = strWriteField
                            End If
                        Catch ex As Exception
                            If _logger.IsWarnEnabled Then _logger.Warn("Exception while reading value from dataset", ex)
                        End Try
                    Else
                        If _logger.IsDebugEnabled Then _logger.Debug("Value not changed for textbox. Ignoring update")
                    End If
                End If

            End With

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception white saving value from textbox", ex)

            ' Unlike the fill helpers, this saver rethrows after logging, so a save failure
            ' reaches the caller.
            Throw
        End Try
    End Sub

#End Region

#End Region

End Class
End Namespace
