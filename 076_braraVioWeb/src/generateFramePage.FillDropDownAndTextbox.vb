Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports braraVio.Web.Framework
Imports braraVio.Interop.DbServer
Imports log4net

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' fills dropdownlist with values
    ''' </summary>
    Private Sub FillControlDropDownList(ByVal control As DropDownList, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        ' Errors are logged as fatal and swallowed. The list then stays as far as it was filled,
        ' and its enabled state is left as it was.
        Try
            'get table
            With Me._table
                'get properties of control
                Dim prop As DropDownList = DirectCast(control, DropDownList)

                'skip if combobox is filtered
                If Not String.IsNullOrEmpty(prop.Attributes("Filter_")) Then Exit Sub
                If Not String.IsNullOrEmpty(prop.Attributes("MultiSelectFilter_")) Then Exit Sub

                'get control properties
                Dim fieldid As String = prop.Attributes("fieldId")
                Dim controlName As String = prop.Attributes("controlName")

                ' fieldId holds a three-letter lookup type, then one character that is skipped
                ' whatever it is, then the field name. For example, "lkn" plus one character plus
                ' "Status" gives type "lkn" and field "Status". A missing or shorter id throws,
                ' and the outer handler logs it.
                Dim fieldName As String = fieldid.Trim.Substring(4)
                Dim lookupType As String = Left(fieldid.Trim, 3)

                Dim parserRequest As String = prop.Attributes("viewStateParserRequest")
                Dim properties As String = prop.Attributes("properties")
                Dim hadBlank As Boolean = False

                Dim isDynamicArray As Boolean = CBool(control.Attributes("isDynamicArray"))

                Dim preSelectedValue As String = String.Empty
                'Get the selected value if this is not a new record
                If Me.Page.IsPostBack = True And Me._radioPostback = False Then
                    If Me._newRecord = False AndAlso Not [override] Then
                        ' The selection is captured now because Items.Clear below drops it. It is
                        ' put back by the write-mode or IgnoreOnPostback_ steps further down.
                        preSelectedValue = prop.SelectedValue
                    End If
                End If

                'If this is the first record layout, we want the user to be able to select
                'the default value for this field
                If Me.Page.IsPostBack = True AndAlso DataSupport.IsPropertySet(properties, "IgnoreOnPostback_") Then
                    preSelectedValue = prop.SelectedValue
                End If

                If Me.Page.IsPostBack = True Then
                    Try
                        prop.SelectedValue = .Fields(fieldName).SpecialValue(OrgDbFieldEvalModesEnum.OrgDbFieldEvalRefreshStaleData)
                    Catch ex As Exception
                        prop.SelectedIndex = -1
                    End Try
                End If

                'The list must be cleared before it's filled
                prop.Items.Clear()

                'First, fill list with an optional blank
                If Not String.IsNullOrEmpty(properties) Then
                    If DataSupport.IsPropertySet(properties, "InsertBlank_") Then
                        prop.Items.Add(New ListItem("", ""))
                        hadBlank = True
                    End If
                End If
                'Next, go through every value in the list and check the selected value
                If Not .Fields(fieldName) Is Nothing Then
                    Dim sqlcommand As String = DataSupport.GetPropertyValue(properties, "SQLValues_")
                    ' The SQL source takes precedence over lookupType whenever SQLValues_ is set
                    ' and a connection exists. The lookup-type lists are then not filled.
                    If Not String.IsNullOrEmpty(sqlcommand) AndAlso Not Me._database.Connection Is Nothing Then
                        Dim cmd As New ADODB.Command()
                        cmd.ActiveConnection = Me._database.Connection
                        ' Double quotes are stripped from the stored command before it runs. The
                        ' result must have a column named "value", and each row gives both the
                        ' text and the value of an item.
                        cmd.CommandText = sqlcommand.Replace("""", "")
                        Dim rs As ADODB.Recordset = cmd.Execute()
                        Try
                            If Not (rs.EOF And rs.BOF) Then rs.MoveFirst()
                            Do While rs.EOF = False And rs.BOF = False
                                Dim _value As String = rs.Fields("value").Value.ToString()
                                prop.Items.Add(New ListItem(_value, _value))
                                rs.MoveNext()
                            Loop
                        Finally
                            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
                        End Try
                    ElseIf lookupType = "lkn" Then
                        'combo box contains customized lookup values
                        If Not .Fields(fieldName).LookupValues Is Nothing Then
                            For Each li As String In .Fields(fieldName).LookupValues.Value
                                'fill list with lookup values
                                prop.Items.Add(New ListItem(li, li))
                            Next
                        End If
                    ElseIf lookupType = "lku" Then
                        'combo box contains user names on database
                        prop.Items.Add(New ListItem(UserMessages.GetString("DLG_NO_USER"), ""))

                        ' The entry added above stands for no user and carries an empty value. The
                        ' user named "development" is left out, compared case-insensitively.
                        For Each user As Interop.DbServer.User In Me._database.Users
                            If user.Name.ToString().ToLower() <> "development" Then
                                prop.Items.Add(New ListItem(user.Name & " (" & user.FullName & ")", user.Name))
                            End If
                        Next
                    ElseIf lookupType = "lke" Then
                        'combobox contains external data
                        Dim selected As Boolean = False
                        If Not .Fields(fieldName).LookupValues Is Nothing Then
                            For Each li As String In .Fields(fieldName).LookupValues.Value
                                'fill list with lookup values
                                prop.Items.Add(New ListItem(li, li))

                                ' This fires on (AutoPostBack and first load) or on override, and
                                ' only for the first entry, through the selected flag. An entry
                                ' that is not numeric selects nothing, since CInt(li) needs a number.
                                If (prop.AutoPostBack = True AndAlso Me.Page.IsPostBack = False OrElse [override]) AndAlso selected = False Then
                                    'find out if the current value of lookup array can be found in list
                                    'and set selectedindex if found
                                    selected = True
                                    If IsNumeric(li) Then .Fields(fieldName).LookupValues.SelectIndex(CInt(li))
                                    Err.Clear()
                                End If
                            Next
                        End If
                    End If
                    'set default value for new record
                    If _newRecord OrElse ([override] AndAlso Me.ViewState("isNew") = "True") Then
                        ' The evaluated default must equal an item value already in the list.
                        ' Otherwise the setter throws, and the rest of the fill, including
                        ' enabling and rights, is skipped.
                        If Not .Fields(fieldName).DefaultValuePrq Is Nothing Then
                            Dim _default As String = .Fields(fieldName).DefaultValuePrq.Expression
                            If Not String.IsNullOrEmpty(_default) Then
                                Dim result As String = .Fields(fieldName).DefaultValuePrq.Evaluate(valueMode)
                                prop.SelectedValue = result
                            End If
                        End If
                        Err.Clear()
                    End If

                    'set value of field to combobox ()
                    If Me.Page.IsPostBack = False Or [override] Then
                        Dim o As Object = .Fields(fieldName).SpecialValue(valueMode)
                        ' Null or empty data keeps the current selection. For dynamic arrays the
                        ' lookup array index follows the list index, so both point at the same
                        ' entry.
                        If Not String.IsNullOrEmpty(o) Then
                            prop.SelectedValue = o.ToString
                            If isDynamicArray Then
                                .Fields(fieldName).LookupValues.SelectIndex(prop.SelectedIndex)
                            End If
                        End If
                    End If
                End If

                'If the current record is the EOF-record, disable the controls
                If .Eof And Me.ViewState("isNew").ToString() = "False" Then
                    ' ViewState("isNew") must exist and is compared as the text "True" or "False".
                    ' The ToString in the test above throws when it is missing, which ends the
                    ' fill in the handler below.
                    prop.Enabled = False
                    prop.SelectedIndex = 0
                    prop.Style.Add("background-color", _defaultBackgroundColor)
                Else
                    prop.Enabled = True
                    prop.Style.Add("background-color", _defaultWhite)
                End If

                ' These checks run after the EOF branch has enabled the control, so rights can
                ' only disable it. NoInput applies to new records and NoUpdate to existing ones; a
                ' missing field always disables.
                If .Fields(fieldName) Is Nothing OrElse (Me.ViewState("isNew") = "True" AndAlso .Fields(fieldName).NoInput) Then prop.Enabled = False 'disable field if they don't have the right to add data for this field
                If .Fields(fieldName) Is Nothing OrElse (Me.ViewState("isNew") = "False" AndAlso .Fields(fieldName).NoUpdate) Then prop.Enabled = False 'disable field if they don't have the right to add data for this field

                ' Without write rights, existing records are locked; new records stay editable.
                If Not .CanWriteRecord AndAlso Me.ViewState("isNew") = "False" Then
                    prop.Enabled = False
                End If

                If Me.Page.IsPostBack = True Then
                    ' After a radio postback or on a new record the selection is cleared, unless a
                    ' new record has a database default, which is kept. Otherwise, in write mode
                    ' without override, the value captured before the refill is put back.
                    If Me._radioPostback = True OrElse _newRecord = True Then
                        If _newRecord = True AndAlso Not Me._table.Fields(fieldName).DefaultValuePrq Is Nothing Then
                            'selecte default value for new records (set in database)
                        Else
                            prop.SelectedIndex = -1
                        End If
                    ElseIf Me._write = True AndAlso Not [override] Then
                        prop.SelectedValue = preSelectedValue
                    End If
                End If

                Dim overrideValue As String = DataSupport.GetPropertyValue(properties, "OverrideValue_")

                ' OverrideValue_ is evaluated against current data on the first load only, and it
                ' replaces any selection made above.
                If Not String.IsNullOrEmpty(overrideValue) AndAlso Me.Page.IsPostBack = False Then
                    prop.SelectedValue = Me._database.Parser.CreateRequest(overrideValue, OrgDbCreateRequestEnum.OrgDbCreateExecRequest).Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalCurrentData)
                End If

                'Disable the control if the list is empty
                Dim hasOnlyEmptyValue As Boolean = False
                ' The flag ends True only when every item has an empty value, because the loop
                ' stops at the first non-empty one. For example, ["", ""] is cleared and then
                ' disabled, while ["", "A"] is kept. An empty list leaves the flag False but is
                ' disabled by the count check below.
                For Each c As ListItem In prop.Items
                    hasOnlyEmptyValue = False
                    If String.IsNullOrEmpty(c.Value) Then
                        hasOnlyEmptyValue = True
                    Else
                        Exit For
                    End If
                Next

                If hasOnlyEmptyValue Then
                    prop.Items.Clear()
                End If

                If prop.Items.Count = 0 Then prop.Enabled = False

                'Reset selected value
                If Me.Page.IsPostBack = True AndAlso DataSupport.IsPropertySet(properties, "IgnoreOnPostback_") Then
                    ' This runs last, so the user's choice on a new record wins over the default,
                    ' the database value and OverrideValue_.
                    Dim isnew = Me.ViewState("isNew")
                    If Not isnew Is Nothing Then
                        If CBool(isnew) Then
                            prop.SelectedValue = preSelectedValue
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            If (_logger.IsFatalEnabled) Then
                _logger.Fatal("Exception while filling dropdownlist with data", ex)
            End If
        End Try
    End Sub

    Private Sub HighlightTabWithData(ByRef objectWithControls As Object, ByRef objectWithData As Object)
        ' Only RadPageView containers are handled. Its parent must be a RadMultiPage; otherwise
        ' the cast throws and is logged below.
        If objectWithControls Is Nothing Then Exit Sub
        If objectWithData Is Nothing Then Exit Sub
        Try

            If TypeOf objectWithControls Is RadPageView Then
                With DirectCast(objectWithControls, RadPageView)
                    Dim multipage As RadMultiPage = DirectCast(.Parent, RadMultiPage)

                    'Current pageview is highlighted in any way if data is entered on any control
                    Dim highlightCurrentTab As Boolean = False

                    ' Select Case True takes the first matching case, so a subclass must be listed
                    ' before its base. RadioButton derives from CheckBox and is therefore tested
                    ' first.
                    Select Case True
                        Case TypeOf objectWithData Is Label
                            'skip label if its 3d-label
                            With DirectCast(objectWithData, Label)
                                ' Only labels marked Is3D = "True" whose text is not a lone
                                ' "&nbsp;" count as data.
                                If Not .Attributes("Is3D") Is Nothing Then
                                    If .Attributes("Is3D") = "True" Then
                                        If Not String.IsNullOrEmpty(.Text) Then
                                            If .Text.Trim() <> "&nbsp;" Then
                                                highlightCurrentTab = True
                                            End If
                                        End If
                                    End If
                                End If
                            End With
                        Case TypeOf objectWithData Is TextBox
                            'highlight tab if textbox contains data
                            If Not String.IsNullOrEmpty(DirectCast(objectWithData, TextBox).Text) Then
                                highlightCurrentTab = True
                            End If
                        ' A DropDownList that has items reports index 0 even when nothing was
                        ' chosen, so any non-empty list marks the tab.
                        Case TypeOf objectWithData Is DropDownList
                            'highlight tab if dropdownlist contains data
                            If DirectCast(objectWithData, DropDownList).SelectedIndex >= 0 Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadComboBox
                            ' Text typed into the combo box counts even when no item is selected.
                            With DirectCast(objectWithData, RadComboBox)
                                'highlight tab if dropdownlist contains data
                                If .SelectedIndex >= 0 Then
                                    highlightCurrentTab = True
                                ElseIf Not String.IsNullOrEmpty(.Text) Then
                                    highlightCurrentTab = True
                                End If
                            End With
                        Case TypeOf objectWithData Is RadioButton
                            'highlight tab if radio button is checked
                            If DirectCast(objectWithData, RadioButton).Checked = True Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadioButtonList
                            'highlight tab if radio button list contains data
                            If DirectCast(objectWithData, RadioButtonList).SelectedIndex >= 0 Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is CheckBox
                            'highlight tab if checkbox is checked
                            If DirectCast(objectWithData, CheckBox).Checked = True Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadMaskedTextBox
                            'highlight tab if rad masked textbox contains data
                            If Not String.IsNullOrEmpty(DirectCast(objectWithData, RadMaskedTextBox).Text) Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadDateTimePicker
                            'highlight tab if date time picker contains data
                            If DirectCast(objectWithData, RadDateTimePicker).SelectedDate.HasValue Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadTimePicker
                            'highlight tab if time picker contains data
                            If DirectCast(objectWithData, RadTimePicker).SelectedDate.HasValue Then
                                highlightCurrentTab = True
                            End If
                        Case TypeOf objectWithData Is RadDatePicker
                            'highlight tab if date picker contains data
                            If DirectCast(objectWithData, RadDatePicker).SelectedDate.HasValue Then
                                highlightCurrentTab = True
                            End If
                    End Select

                    If highlightCurrentTab Then
                        ' The tab strip is the sibling whose MultiPageID names this multipage. The
                        ' tab is picked by the page view's index, so tabs and page views must be
                        ' in the same order.
                        For Each cntr As Object In multipage.Parent.Controls
                            If TypeOf cntr Is RadTabStrip Then
                                With DirectCast(cntr, RadTabStrip)
                                    If .MultiPageID = multipage.ID Then
                                        Dim tab As RadTab = .Tabs(DirectCast(objectWithControls, RadPageView).Index)
                                        tab.Font.Bold = True
                                        Exit For
                                    End If
                                End With
                            End If
                        Next
                    Else
                        ' Bold is removed only for new records. On an existing record a tab stays
                        ' bold once any control has set it.
                        If _newRecord Then
                            For Each cntr As Object In multipage.Parent.Controls
                                If TypeOf cntr Is RadTabStrip Then
                                    With DirectCast(cntr, RadTabStrip)
                                        If .MultiPageID = multipage.ID Then
                                            Dim tab As RadTab = .Tabs(DirectCast(objectWithControls, RadPageView).Index)
                                            tab.Font.Bold = False
                                            Exit For
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while highlighting tab with data", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' fills textbox with values
    ''' </summary>
    Private Sub FillControlTextbox(ByVal control As TextBox, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        Try

            If _logger.IsDebugEnabled Then
                _logger.Debug("Filling textbox control with data from table")
            End If

            'get table
            With Me._table
                'get properties of control
                Dim prop As TextBox = DirectCast(control, TextBox)

                'get control properties
                Dim fieldid As String = prop.Attributes("fieldId")
                Dim controlName As String = prop.Attributes("controlName")

                'set data to textbox if current record is not the EOF-record
                If Not .Eof And Me.ViewState("isNew") = "False" Then
                    ' For existing records, either missing right makes the box read-only, unlike
                    ' the drop-down list, which checks NoInput only for new records.
                    If .Fields(fieldid).NoInput OrElse .Fields(fieldid).NoUpdate Then 'disable field if they don't have the right to add or update data for this field
                        prop.ReadOnly = True
                        prop.Style.Remove("background-color") 'reset backgroundcolor to default
                        prop.BackColor = Color.LightGray
                    End If

                    'clear the textbox if New-btn is clicked
                    If Me.ViewState("isNew") = "True" Then
                        If Not Me.ViewState("NewError") Then
                            prop.Text = ""
                        End If
                    Else
                        'do only update textbox if data is loaded (if jump-buttons are clicked for example)
                        'set data if new button is clicked
                        prop.Text = .Fields(fieldid).SpecialValue(valueMode)
                        'Hack for formatting problems
                        If Not prop.Attributes("orgDecimal") Is Nothing Then
                            ' Any orgDecimal attribute, whatever its value, formats the number to
                            ' two decimals; for example, 3.14159 becomes "3.14". FormatNumber uses
                            ' the current culture's separators.
                            prop.Text = FormatNumber(.Fields.Item(fieldid).SpecialValue(valueMode), 2)
                        End If
                    End If
                ElseIf Not Me.Page.IsPostBack Or Me._newRecord = True Or [override] = True Then
                    ' On the EOF record or a new record, the box is emptied on the first load, for
                    ' a new record or on override, and is left as posted otherwise.
                    prop.Text = ""
                End If

                'set default value for new record
                If ([override] AndAlso Me.ViewState("isNew") = "True") OrElse (Not Me.Page.IsPostBack AndAlso Me._newRecord = True) Then
                    ' This applies to a new record on override, or on its first load.
                    If Not Me._table.Fields(fieldid).DefaultValuePrq Is Nothing Then
                        Dim _default As String = Me._table.Fields(fieldid).DefaultValuePrq.Expression
                        If Not String.IsNullOrEmpty(_default) Then
                            Dim result As String = Me._table.Fields(fieldid).DefaultValuePrq.Evaluate(valueMode)
                            prop.Text = result
                        End If
                    End If
                End If

                'If the current record is the EOF-record, disable the controls
                If .Eof And Me.ViewState("isNew").ToString() = "False" Then
                    ' On the EOF record of existing data, the box is emptied and locked, which
                    ' overrides any default set above.
                    prop.Enabled = False
                    prop.Text = ""
                    prop.Style.Add("background-color", _defaultBackgroundColor)
                Else
                    prop.Enabled = True
                    prop.Style.Add("background-color", "#FFFFFF")
                    If Not prop.Attributes("orgType") Is Nothing Then
                        Dim _type As String = prop.Attributes("orgType").ToString()

                        Select Case _type
                            Case "Date"
                                ' A zero time on its own means no date and is shown empty.
                                If prop.Text = "00:00:00" Then
                                    'dont force null dates that are longer than this (we had problem with floats which became e-1 or below)
                                    prop.Text = ""
                                End If
                                ' This keeps the first 10 characters. Time keeps 8, and DateTime
                                ' keeps 19.
                                If prop.Text.Length > 10 Then
                                    'for dates throw away the time part of field
                                    prop.Text = prop.Text.Substring(0, 10)
                                End If
                                ' The script finds the field as document.FormPage plus the server
                                ' ID. The page form must therefore be named FormPage, and the
                                ' rendered name must equal that ID.
                                prop.Attributes.Add("onClick", "show_calendar2('document.FormPage." & prop.ID & "', document.FormPage." & prop.ID & ".value)")
                            Case "Time"
                                If prop.Text.Length > 8 Then
                                    'throw away the date part of time field
                                    prop.Text = prop.Text.Substring(0, 8)
                                End If
                            Case "DateTime"
                                If prop.Text.Length > 19 Then
                                    'cuts the date part to seconds
                                    prop.Text = prop.Text.Substring(0, 19)
                                End If
                                prop.Attributes.Add("onClick", "show_calendar('document.FormPage." & prop.ID & "', document.FormPage." & prop.ID & ".value)")
                                ' The zero-time check runs after the cut to 19 characters, so only
                                ' a value that is exactly "00:00:00" is emptied.
                                If prop.Text = "00:00:00" Then
                                    'dont force null dates that are longer than this (we had problem with floats which became e-1 or below)
                                    prop.Text = ""
                                End If
                        End Select
                    End If
                End If
            End With
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while filling textbox with data", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' fills time picker with values
    ''' </summary>
    Private Sub FillControlTimePicker(ByVal control As RadTimePicker, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        Try

            If _logger.IsDebugEnabled Then
                _logger.Debug("Filling time picker control with data from table")
            End If

            'get table
            With _table
                'get properties of control
                Dim datepicker As RadTimePicker = DirectCast(control, RadTimePicker)

                'get control properties
                Dim fieldid As String = datepicker.Attributes("fieldId")
                Dim controlName As String = datepicker.Attributes("controlName")

                'set data to datepicker if current record is not the EOF-record
                If Not .Eof And Me.ViewState("isNew") = "False" Then
                    ' For time pickers, a missing right disables the control instead of making it
                    ' read-only.
                    If .Fields.Item(fieldid).NoInput OrElse .Fields.Item(fieldid).NoUpdate Then 'disable field if they don't have the right to add or update data for this field
                        datepicker.Enabled = False
                    End If

                    'clear the picker if New-btn is clicked
                    If Me.ViewState("isNew") = "True" Then
                        If Not Me.ViewState("NewError") Then
                            datepicker.SelectedDate = Nothing
                        End If
                    Else
                        'do only update picker if data is loaded (if jump-buttons are clicked for example)
                        'set data if new button is clicked
                        datepicker.SelectedDate = .Fields.Item(fieldid).SpecialValue(valueMode)
                    End If
                ElseIf Not Me.Page.IsPostBack Or Me._newRecord = True Or [override] = True Then
                    datepicker.SelectedDate = Nothing
                End If

                'set default value for new record
                If ([override] = True AndAlso Me.ViewState("isNew") = "True") OrElse (Not Me.Page.IsPostBack AndAlso Me._newRecord = True) Then
                    ' As in the textbox, this applies to a new record on override, or on its first
                    ' load.
                    If Not Me._table.Fields(fieldid).DefaultValuePrq Is Nothing Then
                        Dim _default As String = Me._table.Fields(fieldid).DefaultValuePrq.Expression
                        If Not String.IsNullOrEmpty(_default) Then
                            Dim result As String = Me._table.Fields(fieldid).DefaultValuePrq.Evaluate(valueMode)
                            ' CDate parses with the current culture. Text that is not a date
                            ' throws, and the handler below logs it, which skips the EOF step.
                            datepicker.SelectedDate = CDate(result)
                        End If
                    End If
                End If

                'If the current record is the EOF-record, disable the controls
                If .Eof And Me.ViewState("isNew").ToString() = "False" Then
                    ' On the EOF record of existing data, the picker is emptied and locked.
                    datepicker.Enabled = False
                    datepicker.SelectedDate = Nothing
                Else
                    datepicker.Enabled = True
                End If
            End With
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while filling date picker with data", ex)
            End If
        End Try
    End Sub
End Class
End Namespace
