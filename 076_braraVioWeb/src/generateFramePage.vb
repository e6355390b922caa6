' Builds and drives a data-bound web form page that is generated from XML control definitions.
' CreateControlsForPage reads one definition node and dispatches on its Type attribute to a
' per-type creator method. CheckHandler sorts buttons by the prefix of their controlName attribute
' and sets their enabled state and click handlers from the current record in _table and the
' "isNew" view-state entry. The dropdown and radio selection handlers write the chosen value back
' into the matching _table field, move that field's lookup selection, and record that a write
' happened through ViewState("isWrite") and the _write, _dynamicRadioButton and _radioPostback
' flags. Errors are either logged through _logger or swallowed, so none of these methods throws to
' its caller.
Imports System.Collections.Generic
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports braraVio.Interop.DbServer
Imports braraVio.Interop.ComponentWrapper
Imports System.Xml.Serialization
Imports log4net
Imports System.Web.UI.WebControls.WebControl
Imports System.IO
Imports ADODB
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState


Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region " privates "
#End Region

#Region " methods "
    ''' <param name="button">button to eval</param>
    Private Function CheckHandler(ByVal button As Button) As Boolean
        ' Returns True only for a button whose controlName prefix matches a case below, and False
        ' for Nothing, a missing or empty attribute, or an unknown prefix. For DELETE_ and SAVE_
        ' buttons the click handler is attached only when the button is enabled, so a disabled one
        ' has no record action wired to it.
        Dim result As Boolean

        If Not button Is Nothing Then
            If Not String.IsNullOrEmpty(button.Attributes("controlName")) Then
                ' The prefix runs up to and including the first underscore, compared in upper
                ' case: " save_Main " becomes "SAVE_". With no underscore, IndexOf gives -1, the
                ' length becomes 0 and the prefix is empty, so no case matches and the result
                ' stays False.
                Dim handler As String = button.Attributes("controlName").Trim.ToUpper.Substring(0, button.Attributes("controlName").Trim.ToUpper.IndexOf("_") + 1)
                Select Case handler
                    Case "RESETMASK_"
                        result = True
                    ' Export and e-mail buttons carry the active layout in CommandArgument, so
                    ' their click handlers can tell which layout to act on.
                    Case "EXPORTREPORT_"
                        button.CommandArgument = _activeLayout
                        result = True
                    Case "EMAILREPORT_"
                        button.CommandArgument = _activeLayout
                        result = True
                    Case "GETREPORT_"
                        result = True
                    Case "SEARCHSQL_", "SEARCHUSR_"
                        result = True
                    Case "GENERATEREPORT_"
                        result = True
                    Case "SHOWMEMO_", "EDITMEMO_"
                        result = True
                    ' Abort is available only while a new record is being entered.
                    Case "ABORT_"
                        If Me.ViewState("isNew") = "True" Then
                            button.Enabled = True
                        Else
                            button.Enabled = False
                        End If
                        result = True
                    ' Delete needs a current row (not Eof) that is not a pending new record.
                    Case "DELETE_"
                        If Not _table.Eof AndAlso Me.ViewState("isNew") <> "True" Then
                            button.Enabled = True
                            AddHandler button.Click, AddressOf RecordDelete
                        Else
                            button.Enabled = False
                        End If
                        result = True
                    ' Save is allowed either on an existing row or while a new record is pending,
                    ' so a new record can be saved even when the table is at Eof.
                    Case "SAVE_", "SAVEWSNEW_", "SAVEWS_"
                        If Not _table.Eof OrElse Me.ViewState("isNew") = "True" Then
                            button.Enabled = True
                            AddHandler button.Click, AddressOf RecordSave
                        Else
                            button.Enabled = False
                        End If
                        result = True
                    ' New is blocked while a new record is already pending or the table does not
                    ' allow inserts.
                    Case "NEW_"
                        If Me.ViewState("isNew") = "True" OrElse Not _table.CanInsert = True Then
                            button.Enabled = False
                        Else
                            ' A new detail row needs a current master row: if any master
                            ' relation's table is at Eof, check becomes False and the loop stops
                            ' at the first such table. With no master relations, check stays True
                            ' and the button is enabled.
                            Dim check As Boolean = True
                            For Each masterRelation As Relation In _table.MasterRelations
                                If masterRelation.MasterTable.Eof Then
                                    check = False
                                    Exit For
                                End If
                            Next

                            button.Enabled = check
                        End If
                        result = True
                    Case "CHANGEWSNEW_", "CHANGEWS_"
                        result = True
                End Select
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Handles a postback from a generated dropdown and passes its field id, selected value and
    ''' index on to ChangeDropDownIndex.
    ''' </summary>
    Protected Sub DropDownList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' A sender of any other type throws at once, which lands in the catch below and is
            ' only logged.
            If Not TypeOf (sender) Is DropDownList Then
                Throw New Exception("invalid sender type")
            End If

            Dim dropDown As DropDownList = CType(sender, DropDownList)
            ' The fieldId attribute has a four-character prefix that is dropped here, so
            ' "abcdNAME" gives the field id "NAME". An attribute shorter than four characters
            ' makes Substring throw, and that is logged below.
            Dim fieldId As String = dropDown.Attributes("fieldId").Substring(4)

            ChangeDropDownIndex(fieldId, dropDown.SelectedValue, dropDown.SelectedIndex)
        Catch ex As Exception
            ' Errors, including a missing field in ChangeDropDownIndex, are logged only when error
            ' logging is enabled and are otherwise dropped.
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception after selecting new dropdown index", ex)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes a dropdown selection into the _table field named fieldId and, for lookup fields,
    ''' moves the lookup list to the same index so that the value and the selected entry stay
    ''' together.
    ''' </summary>
    Private Sub ChangeDropDownIndex(ByVal fieldId As String, ByVal value As String, ByVal index As Integer)

        ' A failed value write is swallowed and does not stop the lookup update below. In that
        ' case "isWrite" stays unset, but _write can still become True.
        Try
            _table.Fields.Item(fieldId).Value = value
            ViewState("isWrite") = "True"
        Catch ex As Exception
        End Try
        ' An index of -1 (no selection) skips the lookup update. This field lookup sits outside
        ' the try, so an unknown fieldId throws to the caller.
        If index >= 0 AndAlso Not _table.Fields.Item(fieldId).LookupValues Is Nothing Then
            ' LookupValues must be a _PersistVar. Any other type makes this cast throw to the
            ' caller.
            CType(_table.Fields.Item(fieldId).LookupValues, _PersistVar).SelectIndex(index)
            _write = True
        End If

    End Sub

    ''' <summary>
    ''' catches dynamic arrays index changed events
    ''' </summary>
    Protected Sub RadioButton_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Unlike the dropdown handler, the fieldId attribute is used as-is and the option position
        ' comes from the indexId attribute. The field takes the button's Text as its value.
        Try
            If TypeOf sender Is RadioButton Then
                Dim selectionButton As RadioButton = CType(sender, RadioButton)
                Dim fieldId As String = selectionButton.Attributes("fieldId")
                Dim index As String = selectionButton.Attributes("indexId")

                ' A failed value write is ignored, just as in ChangeDropDownIndex, so the lookup
                ' index is still moved.
                Try
                    _table.Fields.Item(fieldId).Value = selectionButton.Text
                    ViewState("isWrite") = "True"
                Catch ex As Exception
                    'do nothing
                End Try

                ' The indexId text must convert to an Integer. Non-numeric text, a missing field
                ' or a non-_PersistVar lookup throws here, the outer catch drops it, and the two
                ' flags below stay unset.
                CType(_table.Fields.Item(fieldId).LookupValues, _PersistVar).SelectIndex(CType(index, Integer))
                ' These flags record that this postback came from a dynamic radio selection, for
                ' page code that reads them.
                _dynamicRadioButton = True
                _radioPostback = True
            End If
        Catch ex As Exception
            'Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' [Method]: creates Child-Controls according to their definition in the common-definitions-file (or in the script)
    ''' </summary>
    ''' <param name="node">Deliveres the part (node/s) from the xmldoc that contains the control-definitions (from common-definitions OR script)</param>
    ''' <param name="targetControl">Holds the relative (to the WebPage) return-value of frm.Page.Controls.Add() - For example frm (which is a form-type-control) OR FindControl("btns") etc...</param>
    Private Sub CreateControlsForPage(ByVal node As XmlNode, ByVal targetControl As Object)

        ' Every failure in this method, including the argument checks below and any missing XML
        ' attribute, ends in the catch at the bottom, so no control is created for the node and
        ' the caller carries on.
        Try
            If node Is Nothing Then
                Throw New NullReferenceException("node parameter is nothing")
            End If

            If targetControl Is Nothing Then
                Throw New NullReferenceException("targetControl parameter is nothing")
            End If

            ' Stays True unless the node sets DefaultFont to "False", in which case the custom
            ' font properties gathered below are used.
            Dim defaultFont As Boolean = True

            ' Filled with every attribute of the node's first child element, keyed by attribute
            ' name with the attribute value as the item. Attribute names in one XML element are
            ' unique, so the keys do not clash.
            Dim propertiesCollection As New Collection

            ' Built for every node before the type is checked, but only the label types below use
            ' it. If this call throws, no control of any type is created for the node.
            Dim fc As FormControl = DataSupport.CreateFormControlFromXmlNode(node)

            ' The Type match is exact and case-sensitive after trimming. An unknown Type matches
            ' no case, so nothing is created and nothing is logged.
            Select Case node.Attributes("Type").Value.ToString.Trim
                Case "ORGDATA_CONTROL_ACTIVEX"
                    ' Reading .Value on an attribute the node lacks throws a
                    ' NullReferenceException. Each branch therefore needs every attribute it reads
                    ' to be present, and DefaultFont must be present whenever the branch reads it.
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        ' ChildNodes(0) must exist when DefaultFont is "False". Without a child
                        ' element this throws, and the whole control is skipped.
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' IsDynamicArray has to be Boolean text such as "True" or "False". Any other
                    ' text makes CType throw, and the control is not created.
                    CreateControlActiveX(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        node.Attributes("Align").Value, defaultFont, propertiesCollection, targetControl, _
                        node.Attributes("Name").Value, node.Attributes("ToolTip").Value, node.Attributes("CustomOptions").Value, _
                        CType(node.Attributes("IsDynamicArray").Value, Boolean), node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("DynamicParserRequest").Value)

                ' Radio buttons take the same arguments as the ActiveX control. Their postbacks
                ' are handled by RadioButton_SelectedIndexChanged.
                Case "ORGDATA_CONTROL_RADIOBUTTONS"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    CreateControlRadio(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        node.Attributes("Align").Value, defaultFont, propertiesCollection, targetControl, _
                        node.Attributes("Name").Value, node.Attributes("ToolTip").Value, node.Attributes("CustomOptions").Value, _
                        CType(node.Attributes("IsDynamicArray").Value, Boolean), node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("DynamicParserRequest").Value)

                ' Checkboxes take no ToolTip, CustomOptions, dynamic-array flag or
                ' DynamicParserRequest.
                Case "ORGDATA_CONTROL_CHECKBOX"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    CreateControlCheckbox(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        node.Attributes("Align").Value, defaultFont, propertiesCollection, targetControl, _
                        node.Attributes("Name").Value, node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value)

                ' The popup textbox never reads DefaultFont, so it gets no custom font properties.
                Case "ORGDATA_CONTROL_POPUPTEXTBOX"

                    CreateControlPopupTextbox(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        targetControl, node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("ToolTip").Value)

                Case "ORGDATA_CONTROL_LOOKUPUSERS"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The three lookup types share CreateControlDropDownlist. They differ in the
                    ' three-letter prefix ("lku", "lkn", "lke") and in the Boolean after FontPrq,
                    ' which only the LOOKUPEDIT case sets to True.
                    CreateControlDropDownlist(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        defaultFont, propertiesCollection, "lku", targetControl, node.Attributes("Name").Value, _
                        CType(node.Attributes("IsDynamicArray").Value, Boolean), node.Attributes("FontPrq").Value, False, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("DynamicParserRequest").Value)

                Case "ORGDATA_CONTROL_LOOKUPLIST"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If
                    'there is a problem in class _persistvar! it always says, that m_ContainsValueIndex ist not a selectable list
                    'we do no longer check this here!!
                    CreateControlDropDownlist(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        defaultFont, propertiesCollection, "lkn", targetControl, node.Attributes("Name").Value, _
                        CType(node.Attributes("IsDynamicArray").Value, Boolean), node.Attributes("FontPrq").Value, False, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("DynamicParserRequest").Value)

                Case "ORGDATA_CONTROL_LOOKUPEDIT"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If


                    ' This is the only dropdown case that passes True for the flag after FontPrq.
                    CreateControlDropDownlist(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        defaultFont, propertiesCollection, "lke", targetControl, node.Attributes("Name").Value, _
                        CType(node.Attributes("IsDynamicArray").Value, Boolean), node.Attributes("FontPrq").Value, True, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("DynamicParserRequest").Value)

                ' The document control takes only position, size, field, font and view-state
                ' settings, and never reads DefaultFont.
                Case "ORGDATA_CONTROL_DOCUMENT"
                    CreateControlDocument(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, targetControl, _
                        node.Attributes("FontPrq").Value, node.Attributes("ViewStateParserRequest").Value)

                Case "ORGDATA_CONTROL_DATEANDTIME"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The three date/time types share one creator and differ only in the two
                    ' Booleans after Text: (True, True) here, (True, False) for DATE and (False,
                    ' True) for TIME.
                    CreateControlDateTime(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, True, True, targetControl, _
                        node.Attributes("Name").Value, defaultFont, propertiesCollection, _
                        node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value)

                Case "ORGDATA_CONTROL_DATE"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The same call as DATEANDTIME, but the second flag is False.
                    CreateControlDateTime(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, True, False, targetControl, _
                        node.Attributes("Name").Value, defaultFont, propertiesCollection, _
                        node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value)

                Case "ORGDATA_CONTROL_TIME"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The same call as DATEANDTIME, but the first flag is False.
                    CreateControlDateTime(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, False, True, targetControl, _
                        node.Attributes("Name").Value, defaultFont, propertiesCollection, _
                        node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value)

                Case "ORGDATA_CONTROL_COMMANDBUTTON"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' Command buttons use MacroName where other controls use Field, and they also
                    ' pass Icon.
                    CreateControlCommandButton(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("MacroName").Value, node.Attributes("Text").Value, _
                        node.Attributes("Icon").Value, defaultFont, propertiesCollection, targetControl, _
                        node.Attributes("Name").Value, node.Attributes("ToolTip").Value, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("FontPrq").Value, node.Attributes("CustomOptions").Value)

                Case "ORGDATA_CONTROL_FRAME"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The frame is the only type that reads the ParserRequest attribute.
                    CreateControlFrame(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Text").Value, defaultFont, propertiesCollection, targetControl, _
                        node.Attributes("FontPrq").Value, _
                        node.Attributes("ViewStateParserRequest").Value, _
                        node.Attributes("ParserRequest").Value)

                Case "ORGDATA_CONTROL_LABEL3D"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    ' The label types get all their settings from fc, built above. The properties
                    ' gathered for these cases are not passed on.
                    CreateControlLabel(fc, targetControl)

                Case "ORGDATA_CONTROL_STATICTEXT"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    CreateControlLabel(fc, targetControl)

                Case "ORGDATA_CONTROL_LABEL"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    CreateControlLabel(fc, targetControl)

                Case "ORGDATA_CONTROL_DYNAMICTEXT"
                    If node.Attributes("DefaultFont").Value = "False" Then
                        defaultFont = False
                        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
                            propertiesCollection.Add(attr.Value.ToString, attr.Name)
                        Next
                    End If

                    CreateControlLabel(fc, targetControl)

                Case "ORGDATA_CONTROL_MULTILINETEXTBOX"
                    ' A multiline textbox differs from a plain textbox only by the True passed
                    ' after Text. Decimals must be integer text, or CType throws and the control
                    ' is skipped.
                    CreateControlTextbox(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, True, node.Attributes("MaxLength").Value, _
                        node.Attributes("Align").Value, CType(node.Attributes("Decimals").Value, Integer), targetControl, _
                        node.Attributes("ToolTip").Value, node.Attributes("Name").Value, _
                        node.Attributes("FontPrq").Value, node.Attributes("ViewStateParserRequest").Value)

                Case "ORGDATA_CONTROL_TEXTBOX"


                    ' The same call as the multiline case, with False for the multiline flag.
                    CreateControlTextbox(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        False, node.Attributes("MaxLength").Value, _
                        node.Attributes("Align").Value, CType(node.Attributes("Decimals").Value, Integer), targetControl, _
                        node.Attributes("ToolTip").Value, node.Attributes("Name").Value, _
                        node.Attributes("FontPrq").Value, node.Attributes("ViewStateParserRequest").Value)
                Case "ORGDATA_CONTROL_TABSTRIP"


                    ' The tab strip also receives the definition node itself, so its creator can
                    ' read more from it than these attributes.
                    CreateControlTabStrip(node.Attributes("Top").Value, node.Attributes("Left").Value, _
                        node.Attributes("Width").Value, node.Attributes("Height").Value, _
                        node.Attributes("Field").Value, node.Attributes("Text").Value, _
                        False, node.Attributes("MaxLength").Value, _
                        node.Attributes("Align").Value, CType(node.Attributes("Decimals").Value, Integer), CType(node, XmlNode), targetControl, node.Attributes("Name").Value, _
                        node.Attributes("ViewStateParserRequest").Value, node.Attributes("CustomOptions").Value, node.Attributes("FontPrq").Value)
            End Select

        Catch ex As Exception
            'Logger
            If _logger.IsErrorEnabled Then
                ' An exception is logged only when error logging is enabled. Otherwise the failed
                ' control is skipped with no trace.
                _logger.Error("Exception while creating controls for page", ex)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
