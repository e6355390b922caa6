' Copies the values of a page's input controls into the fields of the record held in _table, and
' mirrors them into the matching row of a search result cached in the session. SaveControlsToField
' looks that row up on each call, walks the control tree recursively through panels and multipage
' views, and hands each supported control, the insert flag and the row to a type-specific
' SaveControl method. Those methods share one shape. They skip hidden or disabled controls, read
' the field id from an attribute, and require the field to exist and allow writing. On updates
' they refuse NoUpdate fields, then write through WriteValueToField and set the row column. A
' failure while setting the row is only logged; any other failure propagates and stops the walk.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports Telerik.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpServerUtility
Imports braraVio.Interop.DbServer
Imports Telerik.Charting.Styles

#End Region

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region "Membervariables"

#End Region

#Region "Instances of Database and Instances generated from Database as_... "

#End Region

#Region "SaveControlsToField"

    ''' <summary>
    ''' Writes a radio button list's choice into the record field named by its fieldId attribute and
    ''' into the cached result row. The gates run in order: attribute present, control enabled and
    ''' visible, field exists with canWrite, then insert or updatable field. Failing any gate
    ''' returns with only a debug log.
    ''' </summary>
    Private Sub SaveControlRadioButtonList(ByVal control As RadioButtonList, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try     'bestes Beispiel

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from radiobuttonlist")

            With _table
                Dim anRadioButtonList As RadioButtonList = DirectCast(control, RadioButtonList)

                Dim fieldId As String = anRadioButtonList.Attributes("fieldId")
                If String.IsNullOrEmpty(fieldId) Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No fieldId found. Continue with next control.")
                    Exit Sub
                End If
                If _logger.IsDebugEnabled Then _logger.DebugFormat("FieldId => {0}", fieldId)

                ' Hidden or disabled lists are skipped, so a field whose control is switched off
                ' on the page keeps its stored value.
                If Not anRadioButtonList.Enabled = True OrElse Not anRadioButtonList.Visible = True Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Readiobuttonlist is invisible ({0}) or not enabled ({1}). Continue with next control.", anRadioButtonList.Visible.ToString, anRadioButtonList.Enabled.ToString)
                    Exit Sub
                End If

                ' The OrElse keeps the canWrite read from running when the field lookup returns
                ' Nothing.
                If .Fields(fieldId) Is Nothing OrElse .Fields(fieldId).canWrite <> True Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No write permission => .canWrite = false")
                    Exit Sub
                End If

                ' An insert may set any writable field; an update leaves a field flagged NoUpdate
                ' alone. Example: isInsert False with NoUpdate True leaves hasPermission False,
                ' and the method returns.
                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No write permission")
                    Exit Sub
                End If

                ' The isDynamicArray attribute must hold text that CBool accepts, such as "True"
                ' or "False"; other text throws, and the outer handler logs and rethrows.
                Dim isDynamicArray As Boolean = CBool(anRadioButtonList.Attributes("isDynamicArray"))
                Dim customOptions As String = anRadioButtonList.Attributes("customOptions")

                Dim doPostbackOnSave As Boolean = False
                ' When customOptions carries the DoPostbackOnSave_ flag, as tested by
                ' IsPropertySet, the list's change handler runs here with no event args, before
                ' the field is written.
                If IsPropertySet(customOptions, "DoPostbackOnSave_") Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Executing postback for radiobuttonlist control")
                    doPostbackOnSave = True
                    RadioButtonList_SelectedIndexChanged(anRadioButtonList, Nothing)
                End If

                ' String fields store the HTML-decoded selected value; every other type stores the
                ' zero-based SelectedIndex, which is -1 when nothing is selected. Example: with
                ' items A, B and C and B chosen, the field gets "B" or 1.
                If .Fields(fieldId).Type = OrgDbFieldTypesEnum.CXSTRING Then
                    Dim internalValue As String = HttpUtility.HtmlDecode(anRadioButtonList.SelectedValue)
                    WriteValueToField(fieldId, internalValue)
                Else
                    Dim internalValue As Integer = anRadioButtonList.SelectedIndex
                    WriteValueToField(fieldId, internalValue)
                End If

                Try
                    ' The cached row's column is named table name, underscore, fieldId, so Name
                    ' "Person" and fieldId "City" give "Person_City". A missing column makes
                    ' dr.Item throw; this inner Catch only logs it, so the field write above
                    ' stands and the save continues.
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        If .Fields(fieldId).Type = OrgDbFieldTypesEnum.CXSTRING Then
                            dr.Item(.Name + "_" + fieldId) = HttpUtility.HtmlDecode(anRadioButtonList.SelectedValue)
                        Else
                            dr.Item(.Name + "_" + fieldId) = anRadioButtonList.SelectedIndex
                        End If
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while reading field from datatable", ex)
                End Try

            End With

        Catch ex As Exception
            ' Failures outside the row update are logged and rethrown to SaveControlsToField,
            ' which has no handler of its own, so one failing control ends the whole save pass.
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while writing value to field for radiobuttonlist", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves a single radio button into the field named by its fieldToSave attribute rather than
    ''' fieldId. It runs the same gates as the list, plus a checked test, so of several buttons
    ''' bound to one field only the checked one writes.
    ''' </summary>
    Private Sub SaveControlRadioButton(ByVal control As RadioButton, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try     'bestes Beispiel

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from radiobuttonlist")

            With _table
                Dim anRadioButton As RadioButton = DirectCast(control, RadioButton)

                Dim fieldId As String = anRadioButton.Attributes("fieldToSave")
                If String.IsNullOrEmpty(fieldId) Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No fieldId found. Continue with next control.")
                    Exit Sub
                End If
                If _logger.IsDebugEnabled Then _logger.DebugFormat("FieldId => {0}", fieldId)

                If Not anRadioButton.Enabled = True OrElse Not anRadioButton.Visible = True Then
                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Radiobuttonlist is invisible ({0}) or not enabled ({1}). Continue with next control.", anRadioButton.Visible.ToString, anRadioButton.Enabled.ToString)
                    Exit Sub
                End If

                ' An unchecked button returns here, so it never clears the field; the value stays
                ' whatever the checked button or the existing record supplies.
                If anRadioButton.Checked = False Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Radiobutton is not checked. Continue with next control.")
                    Exit Sub
                End If

                If .Fields(fieldId) Is Nothing OrElse .Fields(fieldId).canWrite <> True Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No write permission => .canWrite = false")
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then
                    If _logger.IsDebugEnabled Then _logger.Debug("No write permission")
                    Exit Sub
                End If

                ' The same CBool rule as in the list method applies to isDynamicArray here:
                ' unconvertible text throws and is rethrown.
                Dim isDynamicArray As Boolean = CBool(anRadioButton.Attributes("isDynamicArray"))
                Dim customOptions As String = anRadioButton.Attributes("customOptions")

                Dim doPostbackOnSave As Boolean = False
                ' With DoPostbackOnSave_ set in customOptions, RadioButton_SelectedIndexChanged
                ' runs for this button before its value is written.
                If IsPropertySet(customOptions, "DoPostbackOnSave_") Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Executing postback for radiobutton control")
                    doPostbackOnSave = True
                    RadioButton_SelectedIndexChanged(anRadioButton, Nothing)
                End If

                ' The button's Text is the stored value: a string field gets the decoded text, any
                ' other field its number, which the text must decode to, or CInt throws and the
                ' outer handler rethrows. The cached row below gets the decoded text.
                If .Fields(fieldId).Type = OrgDbFieldTypesEnum.CXSTRING Then
                    WriteValueToField(fieldId, HttpUtility.HtmlDecode(anRadioButton.Text))
                Else
                    Dim internalValue As Integer = CInt(HttpUtility.HtmlDecode(anRadioButton.Text))
                    WriteValueToField(fieldId, internalValue)
                End If


                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = HttpUtility.HtmlDecode(anRadioButton.Text)
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while reading field from datatable", ex)
                End Try

            End With

        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while writing value to field for radiobutton", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves a RadComboBox into its field. The fieldId attribute holds a three-character type
    ''' prefix, one separator character, then the field id: "str_City" gives fieldType "str" and
    ''' fieldId "City". An attribute shorter than four characters is skipped.
    ''' </summary>
    Private Sub SaveControlRadComboBox(ByVal control As RadComboBox, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from RadComboBox")

            'Saving Values from Radcombobox...

            Dim acomboBox As RadComboBox = DirectCast(control, RadComboBox)

            If Not acomboBox.Visible OrElse Not acomboBox.Enabled Then
                Exit Sub
            End If
            If (acomboBox.Attributes("fieldId") Is Nothing) OrElse (acomboBox.Attributes("fieldId").Length < 4) Then
                Exit Sub
            End If

            ' A value of exactly four characters, such as "str_", leaves an empty fieldId, which
            ' the check below turns into an early return.
            Dim fieldId As String = acomboBox.Attributes("fieldId").Substring(4)
            Dim fieldType As String = acomboBox.Attributes("fieldId").Substring(0, 3)

            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table
                ' Only a present, writable field passes this test; the empty Then branch lets
                ' execution fall through, and every other case exits.
                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_

                Else
                    Exit Sub
                End If

                ' Same permission rule as the other save methods: an insert is always allowed, an
                ' update only when the field is not flagged NoUpdate.
                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                ' The record and the cached row get the selected item's value; typed text with no
                ' selected item is stored as it was entered.
                Dim internalValue As String = acomboBox.Text
                If acomboBox.SelectedItem IsNot Nothing Then internalValue = acomboBox.SelectedValue
                WriteValueToField(fieldId, internalValue)

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        ' The row gets exactly the string written to the field, whether that came
                        ' from the selected item or from typed text.
                        dr.Item(.Name + "_" + fieldId) = internalValue
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try
            End With

        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while writing value to field for dropdownlist", ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Saves a DropDownList into its field, using the same prefixed fieldId format as the combo
    ''' box: the characters from index 4 onward are the field id, the first three the type.
    ''' </summary>
    Private Sub SaveControlDropDownList(ByVal control As DropDownList, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from DropDownList")

            Dim adropdown As DropDownList = DirectCast(control, DropDownList)

            If adropdown.Visible = False OrElse adropdown.Enabled = False Then
                Exit Sub
            End If
            If (adropdown.Attributes("fieldId") Is Nothing) OrElse (adropdown.Attributes("fieldId").Length < 4) Then
                Exit Sub
            End If

            Dim fieldId As String = adropdown.Attributes("fieldId").Substring(4)
            Dim fieldType As String = adropdown.Attributes("fieldId").Substring(0, 3)

            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table

                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_
                Else
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                ' Unlike the radio button list, the selected value is stored as is for every field
                ' type, with no HTML decoding and no index fallback; a list with no items yields
                ' an empty string.
                WriteValueToField(fieldId, adropdown.SelectedValue)

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = adropdown.SelectedValue
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try

            End With
        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while writing value to field for dropdownlist", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves a CheckBox into the field named by its fieldId attribute after the usual visibility,
    ''' canWrite and NoUpdate gates.
    ''' </summary>
    Private Sub SaveControlCheckbox(ByVal control As CheckBox, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from CheckBox")

            Dim aCheckbox As CheckBox = DirectCast(control, CheckBox)
            If aCheckbox.Visible = False OrElse aCheckbox.Enabled = False Then
                Exit Sub
            End If
            Dim fieldId As String = aCheckbox.Attributes("fieldId")
            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table
                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_
                Else
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                ' CInt on a Boolean gives -1 for True and 0 for False, so the record field
                ' receives -1 or 0, while the cached row below receives the Boolean itself.
                WriteValueToField(fieldId, CInt(aCheckbox.Checked))

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = aCheckbox.Checked
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try

            End With

        Catch ex As Exception
            ' Exceptions here are rethrown without a warning log, unlike the list, combo and
            ' drop-down methods.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves a RadDateTimePicker's SelectedDate, a nullable date that is Nothing while the picker
    ''' is empty, into its field and the cached row.
    ''' </summary>
    Private Sub SaveControlDateTimePicker(ByVal control As RadDateTimePicker, ByVal isInsert As Boolean, ByVal dr As DataRow)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from RadDateTimePicker")
            Dim adtp As RadDateTimePicker = DirectCast(control, RadDateTimePicker)

            If Not adtp.Visible OrElse Not adtp.Enabled Then
                Exit Sub
            End If
            Dim fieldId As String = adtp.Attributes("fieldId")
            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table
                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_
                Else
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                WriteValueToField(fieldId, adtp.SelectedDate)

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = adtp.SelectedDate
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try

            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the date-time picker, for a RadDatePicker: gates on visibility, fieldId,
    ''' canWrite and NoUpdate, then writes SelectedDate to the field and the row.
    ''' </summary>
    Private Sub SaveControlDatePicker(ByVal control As RadDatePicker, ByVal isInsert As Boolean, ByVal dr As DataRow)

        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from RadDatePicker")
            Dim adatePicker As RadDatePicker = DirectCast(control, RadDatePicker)
            If adatePicker.Visible = False OrElse adatePicker.Enabled = False Then
                Exit Sub
            End If

            Dim fieldId As String = adatePicker.Attributes("fieldId")
            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table
                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_
                Else
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                WriteValueToField(fieldId, adatePicker.SelectedDate)

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = adatePicker.SelectedDate
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try

            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Same flow for a RadTimePicker; the value written is SelectedDate, the same nullable
    ''' date-time property the date pickers use.
    ''' </summary>
    Private Sub SaveControlTimePicker(ByVal control As RadTimePicker, ByVal isInsert As Boolean, ByVal dr As DataRow)

        Try

            If _logger.IsDebugEnabled Then _logger.DebugFormat("Try saving values from RadTimePicker")
            Dim atimePicker As RadTimePicker = DirectCast(control, RadTimePicker)
            If atimePicker.Visible = False OrElse atimePicker.Enabled = False Then
                Exit Sub
            End If
            Dim fieldId As String = atimePicker.Attributes("fieldId")
            If String.IsNullOrEmpty(fieldId) Then Exit Sub

            With _table
                If Not .Fields(fieldId) Is Nothing AndAlso .Fields(fieldId).canWrite = True Then        'Nicht bei Relationen = kein access_
                Else
                    Exit Sub
                End If

                Dim hasPermission As Boolean = False
                If isInsert = True Then
                    hasPermission = True
                ElseIf isInsert = False AndAlso .Fields(fieldId).NoUpdate = False Then
                    hasPermission = True
                End If
                If hasPermission = False Then Exit Sub

                WriteValueToField(fieldId, atimePicker.SelectedDate)

                Try
                    If dr IsNot Nothing AndAlso dr.Item(.Name + "_" + fieldId) IsNot Nothing Then
                        dr.Item(.Name + "_" + fieldId) = atimePicker.SelectedDate
                    End If
                Catch ex As Exception
                    If _logger.IsWarnEnabled Then _logger.Warn("Exception while saving value to dataset", ex)
                End Try

            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Walks the controls of a page or container and saves each supported input into _table's
    ''' current record. objectWithControls is read through late binding, so any object with a
    ''' Controls collection works. dtcopy is ByRef and receives an empty clone of the cached result
    ''' table's schema whenever a cached table is kept. Each recursive call reads the session again
    ''' and repeats the row lookup.
    ''' </summary>
    Private Sub SaveControlsToField(ByRef objectWithControls As Object, ByRef dtcopy As DataTable, ByVal isInsert As Boolean)

        If _logger.IsDebugEnabled Then _logger.DebugFormat("SaveControlsToField called")

        With _table
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Saving values with oid... {0}", .RecordOid)

            Dim dt As DataTable = Nothing
            Dim dr As DataRow = Nothing        'angezeigte Daten aus Suche (oder sonstiger SQL-Query)

            'Prüfe, ob eine SQL-Auswertung aus der Session vorhanden ist (also wurde nach etwas gesucht?)
            'Wenn dies der Fall ist, dann müssen die Werte Teils auch in die Datatable-Ergebnisliste eingefügt werden
            If ReadSession("dt_" & _activeLayout) IsNot Nothing AndAlso _showSearchSQLData Then            'Suchausgabe oder andere SQL-Auswertung
                ' The cached result is stored per layout under "dt_" plus _activeLayout, and it is
                ' used only while _showSearchSQLData is on.
                dt = ReadSession("dt_" & _activeLayout)

                ' Rows.Find searches the table's primary key for the record's oid, so the cached
                ' table needs a primary key; without one, Find throws, and nothing here catches
                ' it.
                dr = dt.Rows.Find(.RecordOid)
                ' A found row is used only if its __OSWEBCL_RecordOid column equals the record's
                ' oid; otherwise dr and dt are cleared and no row is mirrored. When Find returns
                ' Nothing, the Else branch still clones the schema, and the save methods receive
                ' dr as Nothing.
                If Not dr Is Nothing AndAlso Not dr.Item("__OSWEBCL_RecordOid") = .RecordOid Then
                    dr = Nothing
                    dt = Nothing
                Else
                    dtcopy = dt.Clone
                End If
            End If

            ' Only direct children are examined here. Panels and RadMultiPage page views are
            ' recursed into, children of any other container are not visited, and unlisted control
            ' types are ignored.
            For Each actual As Control In objectWithControls.Controls
                If _logger.IsDebugEnabled Then _logger.DebugFormat("Control found... {0}", actual.GetType.ToString)

                If TypeOf actual Is Label Then        'Label-Text enthält die FIELD_INPUTSIZE... daher ignorieren_
                ElseIf TypeOf actual Is Button Then
                    Dim abutton As Button = DirectCast(actual, Button)
                    ' The tab-strip button named in ViewState writes the value kept in ViewState
                    ' straight into the field's value property, not through WriteValueToField or
                    ' the permission gates, and the button is then coloured red.
                    If abutton.ID = ViewState("TabStripButtonId") Then
                        Dim fieldId As String = ViewState("TabStripButtonFieldId")
                        If Not String.IsNullOrEmpty(fieldId) Then
                            Dim internalValue As String = ViewState("TabStripButtonValue")
                            .Fields(fieldId).value = internalValue
                            abutton.ForeColor = Drawing.Color.Red
                        End If
                    End If
                ElseIf TypeOf actual Is Panel Then
                    Dim apanel As Panel = DirectCast(actual, Panel)
                    SaveControlsToField(apanel, dtcopy, isInsert)
                ElseIf TypeOf actual Is RadMultiPage Then
                    Dim aMultipage As RadMultiPage = DirectCast(actual, RadMultiPage)

                    For Each apage As RadPageView In aMultipage.PageViews
                        SaveControlsToField(apage, dtcopy, isInsert)
                    Next
                ElseIf TypeOf actual Is RadioButtonList Then
                    Me.SaveControlRadioButtonList(DirectCast(actual, RadioButtonList), isInsert, dr)
                ElseIf TypeOf actual Is RadioButton Then
                    ' In ASP.NET, RadioButton derives from CheckBox, so this test must stay ahead
                    ' of the CheckBox test; otherwise radio buttons would be saved as check boxes
                    ' and store -1 or 0.
                    Me.SaveControlRadioButton(DirectCast(actual, RadioButton), isInsert, dr)
                ElseIf TypeOf actual Is TextBox Then
                    Me.SaveControlTextbox(DirectCast(actual, TextBox), isInsert, dr)
                ElseIf TypeOf actual Is DropDownList Then
                    Me.SaveControlDropDownList(DirectCast(actual, DropDownList), isInsert, dr)
                ElseIf TypeOf actual Is CheckBox Then
                    Me.SaveControlCheckbox(DirectCast(actual, CheckBox), isInsert, dr)
                ElseIf TypeOf actual Is RadMaskedTextBox Then
                    'RadMaskedTextbox always lookups to FieldId-String + _Decimal (because FieldSize is mandatory for all fields).
                    'In this case, just ignore saving since RadDoubleBox already saves values (lookup to long-field always!)
                ElseIf TypeOf actual Is RadComboBox Then
                    Me.SaveControlRadComboBox(DirectCast(actual, RadComboBox), isInsert, dr)
                ElseIf TypeOf actual Is RadTimePicker Then
                    Me.SaveControlTimePicker(DirectCast(actual, RadTimePicker), isInsert, dr)
                ElseIf TypeOf actual Is RadDatePicker Then
                    Me.SaveControlDatePicker(DirectCast(actual, RadDatePicker), isInsert, dr)
                ElseIf TypeOf actual Is RadDateTimePicker Then
                    Me.SaveControlDateTimePicker(DirectCast(actual, RadDateTimePicker), isInsert, dr)
                End If

            Next

        End With


    End Sub

#End Region

End Class
End Namespace
