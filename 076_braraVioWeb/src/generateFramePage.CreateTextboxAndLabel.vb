' Builds the absolutely positioned ASP.NET controls for a generated form page: text inputs, labels
' and their fonts. CreateControlTextbox either wraps a Telerik masked box in a positioned panel or
' makes a plain TextBox. CreateControlLabel takes its layout from a FormControl. Both offset the
' left edge when the target container's type is not exactly Panel, and tag the control with a
' fontPrq attribute. AddUserFontForFormControl reads that attribute back, evaluates it through the
' database parser and applies the matching entry from _userFonts. Each builder catches and logs
' its own exceptions, so a failing control is skipped rather than stopping the page.
Imports System.ServiceModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports braraVio.Web
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports System.Xml.Xsl
Imports braraVio.Utility
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports braraVio.Web.classDataHandling.Data.Utils
Imports log4net
Imports braraVio.Web.classDataHandling.Data
Imports braraVio.Web.classDataHandling.Data.DataProvider
Imports braraVio.Web.classDataHandling.Websites.Bases
Imports braraVio.Web.classDataHandling.Websites.MultiLanguage
Imports braraVio.Web.classDataHandling.Websites
Imports braraVio.Web.classDataHandling.Websites.Modules
Imports braraVio.Web.classDataHandling.Websites.Controls
Imports braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum
Imports braraVio.Web.Extensions.Exports.Pdf
Imports braraVio.Web.Extensions

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region "Fields"
#End Region

    ''' <summary>
    ''' Adds one input to addToControl, which is late-bound and only needs a Controls collection.
    ''' Layout arrives as CSS strings such as "120px". IDs come from _controlCount, so the same
    ''' count yields "pnl_5" on the mask path and "a_5" on the plain path.
    ''' </summary>
    Private Sub CreateControlTextbox(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, _
                                     ByVal strId As String, ByVal strText As String, ByVal MultiLine As Boolean, ByVal MaxLength As String, _
                                     ByVal strAlign As String, ByVal intDecimal As Integer, ByVal addToControl As Object, ByVal toolTip As String, ByVal controlName As String, ByVal fontPrq As String, _
                                     ByVal viewstateParserRequest As String)
        Try
            If (_logger.IsDebugEnabled) Then _logger.Debug("Creating textbox control")
            ' An empty field id aborts the build: the exception is caught below, nothing is added
            ' and _controlCount stays unchanged.
            If (String.IsNullOrEmpty(strId)) Then Throw New NullReferenceException("field not set for control")

            ' For mask textboxes, a telerik rad mask control is created
            If (controlName.StartsWith("Mask_")) Then
                Dim maskPanel As New Panel()
                ' On the mask path the panel carries the left/top position, and the masked box
                ' sits inside it with only a width.
                maskPanel.ID = "pnl_" & CStr(_controlCount)
                maskPanel.Style.Add("left", strLeft)
                maskPanel.Style.Add("position", "absolute")
                maskPanel.Style.Add("top", strTop)


                Dim Rmtb As New Telerik.Web.UI.RadMaskedTextBox
                Rmtb.Mask = "LLaaaaa"
                Rmtb.PromptChar = "_"
                Rmtb.RoundNumericRanges = False
                Rmtb.InvalidStyle.ForeColor = System.Drawing.Color.Red

                ' "50%" becomes Unit.Percentage(50). Otherwise "120px" is stripped to "120" and
                ' converted implicitly for Unit.Pixel, so a non-numeric width throws and the
                ' control is skipped.
                If strWidth.Contains("%") Then
                    Rmtb.Width = Unit.Percentage(CInt(strWidth.Replace("%", "")))
                Else
                    Rmtb.Width = Unit.Pixel(strWidth.Replace("px", ""))
                End If

                ' Focus asks the page to give this control focus when rendered.
                Rmtb.Focus()
                Me.AddDefaultFont(Rmtb)
                Rmtb.BorderStyle = BorderStyle.Inset
                Rmtb.BorderWidth = Unit.Pixel(2)
                ' These attributes match those on the plain textbox, so code reading fieldId or
                ' fontPrq finds them on either kind of input.
                Rmtb.Attributes.Add("fieldId", strId)
                Rmtb.Attributes.Add("controlName", controlName)
                Rmtb.Attributes.Add("orgType", "Time")
                Rmtb.Attributes.Add("fontPrq", fontPrq)
                Rmtb.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
                maskPanel.Controls.Add(Rmtb)
                addToControl.Controls.Add(maskPanel)
                SetCurrentTable(Rmtb)

                ' For all other controls, a textbox is created
            Else
                Dim newTextBox As New TextBox
                newTextBox.ID = "a_" & _controlCount.ToString
                newTextBox.Attributes.Add("fieldId", strId)
                newTextBox.Attributes.Add("controlName", controlName)
                newTextBox.Attributes.Add("fontPrq", fontPrq)
                ' Each change appends the textbox ID between ## markers to the changedFields
                ' element's value. For example, editing a_5 twice adds "##a_5####a_5##".
                newTextBox.Attributes.Add("onchange", "document.getElementById('" & changedFields.UniqueID & "').value+='##" & newTextBox.ID & "##'")
                newTextBox.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)

                Me.AddDefaultFont(newTextBox)

                If Not String.IsNullOrEmpty(toolTip) Then
                    ' The tooltip text is a parser request, and the evaluated result is what the
                    ' user sees.
                    newTextBox.ToolTip = _database.Parser.CreateRequest(toolTip).Evaluate().ToString()
                End If

                ' The prefix test trims and upper-cases, so " feedbackhistorie_x" also matches;
                ' the control name itself becomes the initial text.
                If Not String.IsNullOrEmpty(controlName) AndAlso controlName.Trim.ToUpper.StartsWith("FEEDBACKHISTORIE_") Then
                    newTextBox.Text = controlName
                End If

                newTextBox.Style.Add("POSITION", "absolute")
                ' The type name is compared exactly, so a type derived from Panel also gets the
                ' shift. For example, "120px" becomes "123px" outside a Panel and stays "120px"
                ' inside one.
                If addToControl.GetType().ToString <> "System.Web.UI.WebControls.Panel" Then strLeft = CInt(strLeft.Replace("px", "")) + 3 & "px"
                If Not strAlign.Trim.Length = 0 Then newTextBox.Style.Add("text-align", strAlign)
                ' orgDecimal is only written for a positive decimal count; zero or negative leaves
                ' no attribute.
                If intDecimal > 0 Then
                    newTextBox.Attributes.Add("orgDecimal", intDecimal.ToString)
                End If
                If MultiLine Then
                    newTextBox.TextMode = TextBoxMode.MultiLine
                    ' A multiline box is 5px shorter than given, e.g. "60px" gives "55px".
                    ' Single-line boxes get no height.
                    newTextBox.Style.Add("height", CInt(strHeight.Replace("px", "")) - 5 & "px")
                Else
                    newTextBox.TextMode = TextBoxMode.SingleLine
                    ' MaxLength is a string converted implicitly to the Integer property; a
                    ' non-numeric value throws and the control is skipped.
                    newTextBox.MaxLength = MaxLength
                End If

                ' Width is always treated as pixels here, e.g. "200px" gives "196px". A "%" value
                ' on this path fails the conversion.
                strWidth = CInt(strWidth.Replace("px", "")) - 4 & "px"
                newTextBox.Style.Add("width", strWidth)
                newTextBox.Style.Add("left", strLeft)
                newTextBox.Style.Add("top", strTop)
                newTextBox.BorderStyle = BorderStyle.Inset
                newTextBox.BorderWidth = Unit.Pixel(2)

                addToControl.Controls.Add(newTextBox)
                SetCurrentTable(newTextBox)
            End If
            ' The counter advances only after a control is built without an exception. The counter
            ' keeps generated IDs unique within the page.
            _controlCount = _controlCount + 1
        Catch ex As Exception
            If (_logger.IsErrorEnabled) Then _logger.Error("Exception while creating textbox control", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Turns each "&amp;x" into an underlined "x", as in a menu access key. Because text is ByRef,
    ''' passing a property such as Label.Text writes the result back to it. For example, "Save
    ''' &amp;&amp; &amp;Exit" gives "Save &amp;amp; &lt;u&gt;E&lt;/u&gt;xit".
    ''' </summary>
    Private Sub HighlightAccesskey(ByRef text As String)

        ' replace && with character that cant be used

        text = text.Replace("&&", "::amp;::")
        ' Matches exactly one ampersand followed by a word character (letter, digit or
        ' underscore).
        Dim str As New System.Text.RegularExpressions.Regex("\&{1}\w")


        Dim find As String
        Dim replace As String
        For Each match As System.Text.RegularExpressions.Match In str.Matches(text)
            replace = match.Value
            find = match.Value.Substring(1)
            ' Replace changes every occurrence, so duplicate matches later in the loop find
            ' nothing left to change.
            text = text.Replace(replace, "<u>" & find & "</u>")
        Next

        ' Any ampersand still left, such as one followed by a space or ending the text, shows as
        ' an underscore.
        text = text.Replace("&", "_")

        ' re-insert the correct ampersands
        text = text.Replace("::amp;::", "&amp;")

    End Sub

    ''' <summary>
    ''' Builds a non-viewstate label from a FormControl. MakeControl3D and the Panel check change
    ''' the FormControl's own Left, Width and Height before the style lines read them, so the
    ''' caller's object keeps the adjusted values.
    ''' </summary>
    Private Sub CreateControlLabel(ByVal control As FormControl, ByVal targetControl As Object)
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Creating label")
            End If
            Dim newLabel As New Label
            newLabel.EnableViewState = False
            newLabel.Attributes.Add("fontPrq", control.FontParserRequest)
            If Not String.IsNullOrEmpty(control.ParserRequest) Then
                ' Parser requests are HTML-encoded and marked with "prq:" instead of being
                ' evaluated here. With an image list, e.g. "icons", the text becomes
                ' "iml_icons_prq:...".
                newLabel.Text = "prq:" + HttpUtility.HtmlEncode(control.ParserRequest)
                If Not String.IsNullOrEmpty(control.ImageList) Then
                    newLabel.Text = "iml_" + control.ImageList + "_" + newLabel.Text
                End If
            ElseIf Not String.IsNullOrEmpty(control.Text) Then
                newLabel.Text = control.Text
            End If
            If String.IsNullOrEmpty(newLabel.Text) Then
                ' An empty label gets a non-breaking space, so it still renders as an element with
                ' content.
                newLabel.Text = "&nbsp;"
            Else
                ' Access-key underlining applies only to literal text, never to prq: or iml_
                ' markers.
                If Not newLabel.Text.StartsWith("prq:") AndAlso Not newLabel.Text.StartsWith("iml_") Then
                    If control.Shortcut Then
                        HighlightAccesskey(newLabel.Text)
                    End If
                End If
            End If
            If Not control.DefaultFont Then
                AddCustomFont(newLabel, control.Font)
            Else
                AddDefaultFont(newLabel)
            End If
            If Not control.Flat Then
                ' A 3D label shrinks by 4px in height and 5px in width and moves 1px right. For
                ' example, left 100 becomes 101 here, then 105 outside a Panel.
                MakeControl3D(newLabel, control)
            Else
                newLabel.Attributes.Add("Is3D", False)
                If Not control.WordWrap Then
                    newLabel.Style.Add("white-space", "nowrap")
                End If
            End If
            ' This uses the same exact type-name test as the textbox builder, but with a 4px
            ' offset.
            If targetControl.GetType().ToString <> "System.Web.UI.WebControls.Panel" Then
                control.Left = Unit.Parse(control.Left.Value + 4 & "px")
            End If
            newLabel.Style.Add("POSITION", "absolute")
            newLabel.Style.Add("left", control.Left.ToString)
            newLabel.Style.Add("top", control.Top.ToString)
            newLabel.Style.Add("width", control.Width.ToString)
            newLabel.Style.Add("height", control.Height.ToString)
            newLabel.Style.Add("text-align", control.Align)
            targetControl.Controls.Add(newLabel)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while creating label control", ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Applies a named user font only to Label, TextBox and RadComboBox; other types fall into
    ''' empty cases and keep their font.
    ''' </summary>
    Private Sub AddUserFontForFormControl(ByVal obj As Object, ByVal valueMode As Interop.DbServer.OrgDbFieldEvalModesEnum)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Checking user font for control => {0} ", obj.GetType().ToString())
            ' obj is late-bound; any exception in this method is logged, leaving the control
            ' with its earlier font.
            Dim fontPrq As String = CStr(obj.Attributes("fontPrq"))
            ' Controls without a fontPrq attribute, e.g. labels from a FormControl with no font
            ' request, leave here.
            If String.IsNullOrEmpty(fontPrq) Then
                If _logger.IsDebugEnabled Then
                    _logger.Debug("Fontprq is empty")
                End If
                Return
            End If
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Evaluating user font for control => {0} / {1}", obj.GetType().ToString(), fontPrq)
            ' The font request is evaluated with the caller's mode; its string result is the key
            ' into _userFonts.
            Dim fontName As String = _database.Parser.CreateRequest(fontPrq).Evaluate(valueMode).ToString()
            If String.IsNullOrEmpty(fontName) Then
                If _logger.IsDebugEnabled Then
                    _logger.Debug("Fontname is empty")
                End If
                Return
            End If
            If Me._userFonts.ContainsKey(fontName) Then
                ' Select Case True runs the first case whose type test holds, and VB cases never
                ' fall through.
                Select Case True
                    Case TypeOf obj Is Label
                        Dim _label = CType(obj, Label)
                        Dim userFont = Me._userFonts(fontName)
                        _label.Style.Add("font-family", userFont.Family)
                        _label.Style.Add("font-size", userFont.Size)
                        _label.Font.Bold = userFont.Bold
                        _label.ForeColor = Drawing.ColorTranslator.FromHtml(userFont.Color)
                        _label.Font.Name = userFont.Family
                        _label.Font.Italic = userFont.Italic
                        _label.Font.Underline = userFont.Underline
                        ' userFont.Size must parse as a FontUnit; if it fails, the styles set
                        ' above remain and the exception is logged.
                        _label.Font.Size = System.Web.UI.WebControls.FontUnit.Parse(userFont.Size)
                        userFont = Nothing
                    Case TypeOf obj Is TextBox
                        Dim _textbox = CType(obj, TextBox)
                        Dim userFont = Me._userFonts(fontName)
                        _textbox.Style.Add("font-family", userFont.Family)
                        _textbox.Style.Add("font-size", userFont.Size)
                        _textbox.Font.Bold = userFont.Bold
                        _textbox.ForeColor = Drawing.ColorTranslator.FromHtml(userFont.Color)
                        _textbox.Font.Name = userFont.Family
                        _textbox.Font.Italic = userFont.Italic
                        _textbox.Font.Underline = userFont.Underline
                        _textbox.Font.Size = System.Web.UI.WebControls.FontUnit.Parse(userFont.Size)
                        userFont = Nothing
                    Case TypeOf obj Is DropDownList
                    ' RadioButton derives from CheckBox, so radio buttons stop at the CheckBox
                    ' case; both cases leave the font unchanged.
                    Case TypeOf obj Is CheckBox
                    Case TypeOf obj Is Button
                    Case TypeOf obj Is RadioButton
                    Case TypeOf obj Is RadioButtonList
                    Case TypeOf obj Is RadComboBox
                        Dim _combo = CType(obj, RadComboBox)
                        Dim userFont = Me._userFonts(fontName)
                        _combo.Style.Add("font-family", userFont.Family)
                        _combo.Style.Add("font-size", userFont.Size)
                        _combo.Font.Bold = userFont.Bold
                        _combo.ForeColor = Drawing.ColorTranslator.FromHtml(userFont.Color)
                        _combo.Font.Name = userFont.Family
                        _combo.Font.Italic = userFont.Italic
                        _combo.Font.Underline = userFont.Underline
                        _combo.Font.Size = System.Web.UI.WebControls.FontUnit.Parse(userFont.Size)
                        userFont = Nothing
                    Case TypeOf obj Is RadMaskedTextBox
                    Case TypeOf obj Is RadTextBox
                    Case TypeOf obj Is RadDateTimePicker
                    Case TypeOf obj Is RadDatePicker
                    Case TypeOf obj Is RadTimePicker
                End Select
            Else
                ' An evaluated name with no _userFonts entry is only logged as a warning.
                If _logger.IsWarnEnabled Then
                    _logger.WarnFormat("User font not found => {0}", fontName)
                End If
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while applying user font", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the FormControl font as inline CSS on a late-bound control. Bold, italic and
    ''' underline are only added when true, so false never removes a style set earlier.
    ''' </summary>
    Private Sub AddCustomFont(ByRef obj As Object, ByVal fontInfo As Font)
        obj.Style.Add("font-family", fontInfo.Name)
        obj.Style.Add("font-size", fontInfo.Size.ToString)
        If fontInfo.Bold Then
            obj.Style.Add("font-weight", "bold")
        End If
        If fontInfo.Italic Then
            obj.Style.Add("font-style", "italic")
        End If
        If fontInfo.Underline Then
            obj.Style.Add("text-decoration", "underline")
        End If
        obj.Style.Add("color", fontInfo.Color)
    End Sub
    ''' <summary>
    ''' Sunken look: silver top and left borders and white bottom and right borders, with extra top
    ''' and left padding. The FormControl's stored size and position are then adjusted, so the
    ''' caller must read them after this call.
    ''' </summary>
    Private Sub MakeControl3D(ByRef obj As Object, ByRef control As FormControl)
        obj.Style.Add("padding", "1px")
        obj.Style.Add("border-top", "1px silver solid")
        obj.Style.Add("border-left", "1px silver solid")
        obj.Style.Add("border-bottom", "1px white solid")
        obj.Style.Add("border-right", "1px white solid")
        obj.Style.Add("padding-top", "3px")
        obj.Style.Add("padding-left", "3px")
        control.Height = Unit.Parse(control.Height.Value - 4 & "px")
        control.Width = Unit.Parse(control.Width.Value - 5 & "px")
        control.Left = Unit.Parse(control.Left.Value + 1 & "px")
        ' Is3D is written here as True and as False on the flat path of CreateControlLabel, so
        ' each label gets the attribute either way.
        obj.Attributes.Add("Is3D", True)
        obj.Style.Add("overflow", "hidden")
    End Sub

End Class
End Namespace
