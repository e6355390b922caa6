' Binds two kinds of page control, a radio button list and an editable combo box, to one field of
' the current record in `_table`. The settings come from the control's own attributes. Both
' routines work in the same order. They rebuild the items from the field's lookup values or a SQL
' query, select the stored or default value, and then apply the enable, disable and hide rules.
' Those rules draw on `ViewState("isNew")`, `_newRecord`, the postback flags and the field's
' `NoInput` and `NoUpdate` settings. `LookupIndexOf` maps an HTML-encoded radio item value back to
' its lookup position, so the field's lookup selection follows the control. Any exception is
' logged and swallowed, which can leave the control half filled.
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports log4net
Imports Telerik.Web.UI.GridExcelBuilder
Imports System.Linq

Imports System.Diagnostics
Imports System.Threading.Thread
Imports System.Web.UI
Imports System.Web.UI.HtmlControls


Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filling a radio button list with data
    ''' </summary>
    ''' <param name="control">The radiobuttonlist control to be filled</param>
    Private Sub FillControlRadioButtonList(control As RadioButtonList, [override] As Boolean, valueMode As OrgDbFieldEvalModesEnum, objectWithControls As Object)
        ' The whole fill runs inside this `Try`, so any failure is logged and never reaches the
        ' page.
        Try
            With _table
                ' A hidden radio list is left exactly as it was, with no refill and no change to
                ' its enabled state.
                If Not control.Visible Then
                    Return
                End If
                Dim fieldId As String = control.Attributes("fieldId")
                Dim isDynamicArray As Boolean = CBool(control.Attributes("isDynamicArray"))
                Dim customOptions As String = control.Attributes("customOptions")
                Dim hasNeverResetFlag = DataSupport.IsPropertySet(customOptions, "NeverReset_")
                Dim initialArraySetPerformed As Boolean

                ' Items are rebuilt only on the first load or on a tab strip or radio postback. On
                ' other postbacks the list keeps the items restored from view state.
                If Page.IsPostBack = False Or _tabstripButtonPostback Or _radioPostback Then
                    control.Items.Clear()

                    initialArraySetPerformed = False
                    Dim liCounter As Integer = 0
                    For Each value As String In .Fields(fieldId).LookupValues.Value
                        Dim li As New ListItem
                        li.Enabled = True
                        ' Text is HTML-encoded and reused as the value. Any later selection must
                        ' therefore compare against encoded strings.
                        li.Text = HttpUtility.HtmlEncode(value)
                        li.Value = li.Text
                        ' `indexId` counts every lookup value, blanks included, so it matches the
                        ' position returned by `LookupIndexOf`. For lookup values `{"", "A",
                        ' "B"}`, "A" gets `indexId` 1.
                        li.Attributes.Add("indexId", liCounter)

                        If Not String.IsNullOrEmpty(value) Then
                            control.Items.Add(li)
                        End If
                        ' A blank is never added as an item. A leading blank is recorded in the
                        ' `StartsWithBlank` attribute instead.
                        If String.IsNullOrEmpty(value) AndAlso liCounter = 0 Then
                            control.Attributes.Add("StartsWithBlank", True)
                        End If

                        liCounter += 1
                        If Not initialArraySetPerformed Then
                            If isDynamicArray AndAlso Not _radioPostback Then
                                initialArraySetPerformed = True
                            End If
                        End If
                    Next
                End If

                ' The list starts disabled and is enabled only for a new record or when the table
                ' is positioned on a record.
                control.Enabled = False
                If ViewState("isNew") IsNot Nothing AndAlso ViewState("isNew").ToString = "True" Then
                    control.Enabled = True
                End If

                Dim databaseEof As Boolean = .Eof
                If Not .Eof Then
                    control.Enabled = True
                    control.Style.Add("margin", "0px")
                    control.Style.Add("padding", "0px")
                    control.CellPadding = 0
                    control.CellSpacing = 0
                    Dim value1 As String = .Fields(fieldId).SpecialValue(valueMode)
                    ' The stored value is applied only on the first load, on override, or on a
                    ' radio postback. Otherwise the user's posted choice is kept.
                    If Page.IsPostBack = False Or [override] = True Or _radioPostback Then
                        Try
                            control.SelectedValue = HttpUtility.HtmlEncode(value1)
                        Catch ex As Exception
                            ' Setting `SelectedValue` to a value that is not among the items
                            ' throws, so the first item is selected instead.
                            control.SelectedIndex = 0
                        Finally
                            If isDynamicArray Then
                                ' For a dynamic array, the field's lookup selection is moved to
                                ' the chosen item's lookup position, counting blanks.
                                If control.SelectedIndex >= 0 Then _table.Fields(fieldId).LookupValues.SelectIndex(LookupIndexOf(fieldId, control.SelectedValue))
                            End If
                        End Try
                    End If
                End If

                ' A dynamic-array list posts back on change, so dependent values can be refilled
                ' on the server.
                If control.Enabled AndAlso control.Attributes("isDynamicArray") IsNot Nothing AndAlso CBool(control.Attributes("isDynamicArray")) Then
                    control.AutoPostBack = True
                End If

                ' For a new record (also on override), a configured default replaces the value
                ' chosen above. Without a default, a new record starts with nothing selected.
                If ([override] = True And ViewState("isNew") = "True") Or _newRecord Then
                    If Not _table.Fields(fieldId).DefaultValuePrq Is Nothing Then
                        Dim defvalue As String = HttpUtility.HtmlEncode(_table.Fields(fieldId).DefaultValuePrq.Evaluate(valueMode).ToString)
                        control.SelectedValue = defvalue
                        _table.Fields(fieldId).LookupValues.SelectIndex(LookupIndexOf(fieldId, control.SelectedValue))
                    Else
                        If _newRecord Then
                            control.SelectedIndex = -1
                        End If
                    End If
                End If

                ' On a new record `NoInput` disables the list, and on an existing record
                ' `NoUpdate` does. Both checks run after the code that enables it.
                If ViewState("isNew") = "True" Then
                    If .Fields(fieldId).NoInput Then
                        control.Enabled = False
                    End If
                End If

                If ViewState("isNew") = "False" Then
                    If .Fields(fieldId).NoUpdate Then
                        control.Enabled = False
                    End If
                End If

                Dim viewStateParserRequest As String = control.Attributes("viewStateParserRequest")
                If Not String.IsNullOrEmpty(viewStateParserRequest) Then
                    ' The configured parser expression is evaluated in read mode. A result of "1"
                    ' disables the list and "2" hides it. Any other result changes nothing.
                    Dim viewStateParserRequestValue As String = _database.Parser.CreateRequest(viewStateParserRequest).Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ).ToString
                    Select Case viewStateParserRequestValue
                        Case "1"
                            control.Enabled = False
                        Case "2"
                            control.Visible = False
                    End Select
                End If

                ' When the list is hidden inside a `Panel`, the panel is hidden too, along with
                ' the label whose ID is the panel ID plus "_label".
                If Not control.Visible AndAlso TypeOf control.Parent Is Panel Then
                    control.Parent.Visible = False
                    'Label
                    Dim lblPrompt As Label = CType(Page.FindControl(control.Parent.ID & "_label"), Label)
                    If lblPrompt IsNot Nothing Then
                        lblPrompt.Visible = False
                    End If
                End If

                If control.AutoPostBack Then
                    ' The handler is attached again on every fill, because event wiring is not
                    ' kept across requests.
                    AddHandler control.SelectedIndexChanged, AddressOf RadioButtonList_SelectedIndexChanged
                Else
                    ' `ChangeRegister_` holds a tab index. A click then switches the surrounding
                    ' multipage to that tab after 250 ms.
                    Dim changeRegister As String = DataSupport.GetPropertyValue(customOptions, "ChangeRegister_")
                    If Not String.IsNullOrEmpty(changeRegister) Then
                        If _logger.IsDebugEnabled Then
                            _logger.Debug("ChangeRegister_ value found for control")
                        End If

                        Dim radpageView As RadPageView = Nothing

                        ' The page view is looked for only as the parent or the grandparent of the
                        ' list.
                        If TypeOf control.Parent Is RadPageView Then
                            radpageView = CType(control.Parent, RadPageView)
                        ElseIf TypeOf control.Parent.Parent Is RadPageView Then
                            radpageView = CType(control.Parent.Parent, RadPageView)
                        End If

                        If radpageView IsNot Nothing AndAlso TypeOf radpageView.Parent Is RadMultiPage Then
                            Dim radMultiPage As RadMultiPage = CType(radpageView.Parent, RadMultiPage)
                            Dim tabstripID As String = radMultiPage.Attributes("tabStripId")
                            ' `CInt` throws on a non-numeric `ChangeRegister_` value, and the
                            ' outer `Catch` logs that.
                            Dim pageIndex = CInt(changeRegister)
                            control.Attributes.Add("onclick", "javascript:setTimeout(""SelectTab('" & radMultiPage.ClientID & "', '" & tabstripID & "','" & pageIndex.ToString & "')"", 250);")
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            If _logger.IsFatalEnabled Then
                _logger.Fatal("Exception while filling radiobuttonlist with data", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the lookup position of an encoded item value, counting blank lookup values.
    ''' </summary>
    Private Function LookupIndexOf(fieldId As String, itemValue As String) As Integer
        ' An empty item value never matches and returns -1.
        If String.IsNullOrEmpty(itemValue) Then Return -1
        Dim position As Integer = 0
        ' Each lookup value is encoded before the comparison, the same way the radio items were
        ' built. For values `{"", "A&B"}` and the item value "A&amp;B`, the result is 1.
        For Each value As String In _table.Fields(fieldId).LookupValues.Value
            If HttpUtility.HtmlEncode(value) = itemValue Then Return position
            position += 1
        Next
        Return -1
    End Function

    Private Sub FillControlDropDownListEditable(control As RadComboBox, [override] As Boolean, valueMode As OrgDbFieldEvalModesEnum, objectWithControls As Object)
        Try
            With _table
                Dim rCombo As RadComboBox = CType(control, RadComboBox)
                Dim filterDefinition As String = rCombo.Attributes("Filter_")

                ' A combo box that carries a `Filter_` or `MultiSelectFilter_` attribute is left
                ' untouched by this routine.
                If Not String.IsNullOrEmpty(filterDefinition) Then
                    Return
                End If
                Dim multiSelectFilter As String = rCombo.Attributes("MultiSelectFilter_")
                If Not String.IsNullOrEmpty(multiSelectFilter) Then
                    Return
                End If

                Dim fieldId As String = rCombo.Attributes("fieldId")
                Dim controlName As String = rCombo.Attributes("controlName")
                ' The field name is whatever follows the first four characters of `fieldId`, and
                ' the first three characters pick the source. For "lke_Status" that gives "Status"
                ' and "lke". A `fieldId` shorter than four characters makes `Substring` throw,
                ' which the outer `Catch` logs.
                Dim shortFieldId As String = fieldId.Trim.Substring(4)
                Dim shortStartId As String = Left(fieldId.Trim, 3)

                Dim viewStateParserRequest As String = rCombo.Attributes("viewStateParserRequest")
                Dim properties As String = rCombo.Attributes("properties")

                Dim isBlankProcessed As Boolean = False
                Dim insertBlank As String = String.Empty
                If (Page.IsPostBack AndAlso _radioPostback = False) And _newRecord = False And [override] = False Then
                    'We already have a selected value on the control, we have to set it after the refill. 
                    insertBlank = rCombo.SelectedValue
                End If
                ' The posted selection is captured before `Items.Clear` discards it. It is
                ' restored at the end for new records when `IgnoreOnPostback_` is set.
                If Page.IsPostBack Then
                    If DataSupport.IsPropertySet(properties, "IgnoreOnPostback_") Then
                        insertBlank = rCombo.SelectedValue
                    End If
                End If

                rCombo.Items.Clear()

                If Not String.IsNullOrEmpty(properties) Then
                    ' With `InsertBlank_`, an empty item comes first. The flag lets a stored empty
                    ' value keep the current selection further down.
                    If DataSupport.IsPropertySet(properties, "InsertBlank_") Then
                        rCombo.Items.Add(New RadComboBoxItem("", ""))
                        isBlankProcessed = True
                    End If
                End If

                If Not .Fields(shortFieldId) Is Nothing Then
                    'check for individual SQL
                    Dim sqlValues As String = DataSupport.GetPropertyValue(properties, "SQLValues_")
                    ' Items come from `SQLValues_` when a connection exists, and from the field's
                    ' lookup values only for an "lke" prefix. Otherwise only the optional blank
                    ' item is added.
                    If Not String.IsNullOrEmpty(sqlValues) AndAlso _database.Connection IsNot Nothing Then
                        Dim command As New ADODB.Command
                        command.ActiveConnection = _database.Connection
                        ' Double quotes are removed from the configured SQL. Each row must have a
                        ' column named "value", which supplies both the item text and the item
                        ' value.
                        command.CommandText = sqlValues.Replace("""", "")

                        Dim rResults As ADODB.Recordset = command.Execute()
                        Try
                            If Not (rResults.BOF AndAlso rResults.EOF) Then rResults.MoveFirst()

                            While rResults.EOF = False And rResults.BOF = False
                                Dim value As String = rResults.Fields("value").Value.ToString
                                rCombo.Items.Add(New RadComboBoxItem(value, value))
                                rResults.MoveNext()
                            End While
                        Finally
                            ' The recordset is closed even if reading a row fails.
                            If rResults.State = ADODB.ObjectStateEnum.adStateOpen Then rResults.Close()
                        End Try

                    ElseIf shortStartId = "lke" Then
                        Dim initialArraySetPerformed As Boolean = False
                        For Each value As String In .Fields(shortFieldId).LookupValues.Value
                            ' Unlike the radio list, combo items are added without HTML encoding.
                            rCombo.Items.Add(New RadComboBoxItem(value, value))
                            If rCombo.AutoPostBack Then
                                If Page.IsPostBack = False Or [override] = True Then
                                    If Not initialArraySetPerformed Then
                                        initialArraySetPerformed = True
                                        ' The first lookup value is converted to an integer and
                                        ' used as the index. A non-numeric value selects nothing.
                                        If IsNumeric(value) Then _table.Fields(shortFieldId).LookupValues.SelectIndex(CInt(value))
                                        ' The VB `Err` object is cleared so that no error state is
                                        ' carried forward from this step.
                                        Err.Clear()
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' A default applies only when its expression is non-empty, and it sets both
                    ' the editable text and the selection.
                    If Page.IsPostBack = False Or _newRecord = True Or [override] Then
                        If Not _table.Fields(shortFieldId).DefaultValuePrq Is Nothing Then
                            Dim defValue As String = _table.Fields(shortFieldId).DefaultValuePrq.Expression
                            If Not String.IsNullOrEmpty(defValue) Then
                                Dim value As String = _table.Fields(shortFieldId).DefaultValuePrq.Evaluate(valueMode)
                                rCombo.Text = value
                                rCombo.SelectedValue = value
                            End If
                        End If
                        Err.Clear()
                    End If
                    ' For an existing record outside a search mask layout, the stored value then
                    ' overwrites the default. The layout check ignores case.
                    If _newRecord = False AndAlso _activeLayout.ToUpper.StartsWith("SEARCHMASK_") = False Then
                        Dim value As String = .Fields(shortFieldId).SpecialValue(valueMode)
                        ' When a blank item was inserted, an empty stored value leaves the current
                        ' selection as it is.
                        If isBlankProcessed = False OrElse Not String.IsNullOrEmpty(value) Then
                            rCombo.Text = value
                            rCombo.SelectedValue = value
                        End If
                    End If
                End If

                ' `ViewState("isNew")` must exist here: `And` evaluates both sides, so a missing
                ' entry throws even when `Eof` is false. With no current record on an
                ' existing-record view, the box is greyed out and reset to its first item.
                If .Eof And ViewState("isNew").ToString = "False" Then
                    rCombo.Enabled = False
                    rCombo.SelectedIndex = 0
                    rCombo.Style.Add("background-color", _defaultBackgroundColor)
                Else
                    rCombo.Enabled = True
                    rCombo.Style.Add("background-color", _defaultWhite)
                End If

                ' A field name that does not resolve in the table always disables the box. This is
                ' checked before each of the `NoInput` and `NoUpdate` rules.
                If .Fields(shortFieldId) Is Nothing Then
                    rCombo.Enabled = False
                Else
                    If ViewState("isNew") = "True" Then
                        If .Fields(shortFieldId).NoInput Then
                            rCombo.Enabled = False
                        End If
                    End If
                End If

                If .Fields(shortFieldId) Is Nothing Then
                    rCombo.Enabled = False
                Else
                    If ViewState("isNew") = "False" Then
                        If .Fields(shortFieldId).NoUpdate Then
                            rCombo.Enabled = False
                        End If
                    End If
                End If

                ' Without write permission, an existing record cannot be edited, but a new one
                ' can.
                If .CanWriteRecord = False Then
                    If ViewState("isNew") = "False" Then
                        rCombo.Enabled = False
                    End If
                End If

                If Page.IsPostBack Then
                    If _radioPostback OrElse _newRecord Then
                        ' On a radio postback or a new record the selection is cleared, except for
                        ' a new record that has a default.
                        If _newRecord AndAlso Not _table.Fields(shortFieldId).DefaultValuePrq Is Nothing Then
                        Else
                            rCombo.SelectedIndex = -1
                        End If
                    End If
                End If

                Dim overrideValue As String = DataSupport.GetPropertyValue(properties, "OverrideValue_")
                ' `OverrideValue_` is evaluated in read mode on the first load only, and it wins
                ' over the stored value and the default.
                If Not String.IsNullOrEmpty(overrideValue) AndAlso Page.IsPostBack = False Then
                    rCombo.SelectedValue = _database.Parser.CreateRequest(overrideValue).Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                End If

                Dim stackBlank As Boolean = False
                ' The loop ends with `stackBlank` true only when every item is empty. For `{"",
                ' ""}` it is true and the list is cleared. For `{"", "A"}` it stops at "A" with
                ' false.
                For Each item As RadComboBoxItem In rCombo.Items
                    stackBlank = False
                    If String.IsNullOrEmpty(item.Value) Then
                        stackBlank = True
                    Else
                        Exit For
                    End If
                Next
                If stackBlank Then
                    rCombo.Items.Clear()
                End If
                ' An empty list, whether it was never filled or was cleared just above, is
                ' disabled.
                If rCombo.Items.Count = 0 Then
                    rCombo.Enabled = False
                End If

                If Page.IsPostBack Then
                    If DataSupport.IsPropertySet(properties, "IgnoreOnPostback_") Then
                        Dim newRecord = ViewState("isNew")
                        ' The value captured before the refill is put back for new records, so a
                        ' postback does not replace the user's choice.
                        If newRecord IsNot Nothing AndAlso CBool(newRecord) Then
                            rCombo.SelectedValue = insertBlank
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are logged at error level here, while the radio list logs at fatal level.
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while filling control with data", ex)
            End If
        End Try
    End Sub

End Class
End Namespace
