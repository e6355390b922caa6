' Builds absolutely positioned form controls for a generated page: checkboxes, popup-text buttons,
' document buttons and Telerik date/time pickers. Each method takes position and size as pixel
' strings, adds the finished control to the container it is given, and shifts left by 4 pixels
' when that container is not a Panel. Checkbox, document and picker ids come from the shared
' _controlCount, and each of those methods increments it after use, while popup textboxes take
' strId as their id. Every method catches its own exceptions and logs them, so bad input leaves
' that control off the page without stopping the caller.
#Region "Imports"
Imports System
Imports System.IO.Compression
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.ColorTranslator
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.Mail

Imports ADODB
Imports Telerik.Web.UI

Imports log4net
Imports log4net.Config
#End Region

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region "private members"
#End Region

    ''' <summary>
    ''' strLeft and strTop must be whole pixel strings such as "120px", because CInt throws on
    ''' anything else. The catch then logs at fatal level and no checkbox is added. By that point
    ''' _controlCount has already advanced, so that id number goes unused.
    ''' </summary>
    Private Sub CreateControlCheckbox(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, ByVal strId As String, ByVal strText As String, ByVal strAlign As String, ByVal defaultFont As Boolean, ByVal FontArray As Microsoft.VisualBasic.Collection, ByVal addToControl As Object, ByVal controlName As String, ByVal fontPrq As String, ByVal viewstateParserRequest As String)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Creating checkbox control")

            If String.IsNullOrEmpty(strId) Then
                Throw New Exception("no field for control")
            End If

            Dim box As New CheckBox
            box.Text = strText
            ' "right" puts the label to the left of the box. Any other value, including an empty
            ' string, puts the label on the right.
            If strAlign = "right" Then
                box.TextAlign = TextAlign.Left
            Else
                box.TextAlign = TextAlign.Right
            End If

            If Not defaultFont Then
                ' FontArray is read by the keys FaceName, Size, Bold, Italic, Underline and Color,
                ' and each flag is compared with the string "True".
                box.Style.Add("font-family", CStr(FontArray("FaceName")))
                ' Size is joined with "pt", so a stored "10" becomes "10pt".
                box.Style.Add("font-size", CStr(FontArray("Size") + "pt"))
                If FontArray("Bold") = "True" Then
                    box.Style.Add("font-weight", "bold")
                End If
                If FontArray("Italic") = "True" Then
                    box.Style.Add("font-style", "italic")
                End If
                If FontArray("Underline") = "True" Then
                    box.Style.Add("text-decoration", "underline")
                End If
                ' FromWin32 reads the integer as a Win32 color value with red in the low byte, so
                ' 255 becomes pure red and ToHtml writes "#FF0000".
                box.Style.Add("color", ColorTranslator.ToHtml(ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
            Else
                AddDefaultFont(box)
            End If

            ' The running counter keeps ids unique within the page. The counter
            ' is shared by all control types.
            box.ID = "a_" & _controlCount.ToString
            ' These custom attributes carry the field id, font and parser request to the rendered
            ' markup, where other code can pick them up by name.
            box.Attributes.Add("fieldId", strId)
            box.Attributes.Add("fontPrq", fontPrq)
            box.Attributes.Add("controlName", controlName)
            box.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
            ' The control name is passed to the client click handler, so the script receives the
            ' group this box belongs to.
            box.Attributes.Add("onclick", "ToggleEveryCheckbox(this,'" & controlName & "');")
            ' InputAttributes lands on the input element itself, not on the wrapper that CheckBox
            ' renders around it. This lets client script match boxes that share a controlName.
            box.InputAttributes.Add("groupName", controlName)

            _controlCount += 1

            ' Both branches position absolutely. Only a container that is not a Panel gets the 4
            ' pixel shift, so "100px" becomes "104px".
            If TypeOf addToControl Is Panel Then
                box.Style.Add("POSITION", "absolute")
            Else
                box.Style.Add("POSITION", "absolute")
                strLeft = CStr(CInt(strLeft.Replace("px", "")) + 4) & "px"
            End If
            ' Left keeps its value and top moves up 2 pixels, so "50px" becomes "48px". Width and
            ' height are used exactly as passed in.
            box.Style.Add("left", CInt(Replace(strLeft, "px", "") - 0) & "px")
            box.Style.Add("top", CInt(Replace(strTop, "px", "") - 2) & "px")
            box.Style.Add("width", strWidth)
            box.Style.Add("height", strHeight)
            addToControl.Controls.Add(box)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while creating checkbox control", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Renders the popup textbox as an empty Button that is marked by its CommandArgument. It uses
    ''' strId directly as the id and leaves _controlCount unchanged. The tooltip goes into the
    ''' custom tooltipPrq attribute instead of ToolTip, and top gets no offset.
    ''' </summary>
    Private Sub CreateControlPopupTextbox(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, ByVal strId As String, ByVal strText As String, ByVal addToControl As Object, ByVal fontPrq As String, ByVal viewstateParserRequest As String, ByVal tooltip As String)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Creating popup textbox control")
            If String.IsNullOrEmpty(strId) Then
                Throw New Exception("no field for control")
            End If
            Dim box As New Button
            box.CommandArgument = "PopupTextbox"
            ' With view state off, nothing about this button persists across postbacks, so it has
            ' to be rebuilt on every request.
            box.EnableViewState = False
            box.Enabled = True
            box.ID = strId
            box.Text = String.Empty
            box.Style.Add("POSITION", "absolute")
            If Not TypeOf addToControl Is Panel Then
                ' This shift is the same one the other methods use, for containers that are not a
                ' Panel: "30px" becomes "34px".
                strLeft = CStr(CInt(strLeft.Replace("px", "")) + 4) & "px"
            End If
            box.Style.Add("left", strLeft)
            box.Style.Add("top", strTop)
            box.Style.Add("width", strWidth)
            box.Style.Add("height", strHeight)
            box.Attributes.Add("tooltipPrq", tooltip)
            box.Attributes.Add("fontPrq", fontPrq)
            box.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
            addToControl.Controls.Add(box)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating popup textbox control", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a disabled, text-less button tagged with CommandArgument "Document" and the field id
    ''' as an attribute. Unlike the checkbox and popup methods, it does not reject an empty strId.
    ''' </summary>
    Private Sub CreateControlDocument(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, ByVal strId As String, ByVal addToControl As Object, ByVal fontPrq As String, ByVal viewstateParserRequest As String)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Creating document control")
            Dim button As New Button
            button.EnableViewState = False
            ' A disabled button renders with the disabled attribute, so the user cannot click it
            ' to post back.
            button.Enabled = False
            ' The id is taken from the shared counter before the counter is incremented. This
            ' happens before positioning, so a failure in parsing strLeft still consumes the
            ' number.
            button.ID = "doc_" & _controlCount
            _controlCount += 1
            button.Attributes.Add("fontPrq", fontPrq)
            button.Attributes.Add("fieldId", strId)
            button.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
            button.Text = ""

            If Not TypeOf addToControl Is Panel Then
                button.Style.Add("POSITION", "absolute")
                strLeft = CStr(CInt(strLeft.Replace("px", "")) + 4) & "px"
            Else
                button.Style.Add("POSITION", "absolute")
            End If
            button.Style.Add("left", strLeft)
            button.Style.Add("top", strTop)
            button.Style.Add("width", strWidth)
            button.Style.Add("height", strHeight)
            button.CommandArgument = "Document"
            addToControl.Controls.Add(button)

        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating document control", ex)
        End Try
    End Sub
    ''' <summary>
    ''' isDate and isTime choose the control. Both set gives a RadDateTimePicker, date only gives a
    ''' RadDatePicker, and time only gives a RadTimePicker. Neither set throws, which is logged,
    ''' nothing is added and the counter stays unchanged.
    ''' </summary>
    Private Sub CreateControlDateTime(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, ByVal strId As String, ByVal strText As String, ByVal isDate As Boolean, ByVal isTime As Boolean, ByVal addToControl As Object, ByVal controlName As String, ByVal DefaultFont As Boolean, ByVal FontArray As Microsoft.VisualBasic.Collection, ByVal fontPrq As String, ByVal viewstateParserRequest As String)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Creating datetime control")
            ' Declared as Object so the shared settings after the branch can be applied late-bound
            ' to whichever picker type was created.
            Dim picker As Object = Nothing

            If isDate = True And isTime = True Then
                If _logger.IsDebugEnabled Then _logger.Debug("Control is DateTime")

                Dim dtPicker As New RadDateTimePicker
                dtPicker.ShowPopupOnFocus = True
                dtPicker.EnableTyping = True
                ' The time popup lists a slot every 30 minutes, and values are shown with a
                ' 24-hour clock.
                dtPicker.TimeView.Interval = New TimeSpan(0, 30, 0)
                dtPicker.TimeView.TimeFormat = "HH:mm:ss"
                dtPicker.DateInput.DisplayDateFormat = "dd.MM.yyyy HH:mm:ss"
                dtPicker.Calendar.FastNavigationSettings.TodayButtonCaption = Resources.Common.Today

                dtPicker.Calendar.FastNavigationSettings.CancelButtonCaption = Resources.Common.Cancel

                dtPicker.Calendar.FastNavigationSettings.DateIsOutOfRangeMessage = Resources.Common.DateIsOutOfRangeMessage
                dtPicker.DatePopupButton.ToolTip = Resources.Common.ShowCalendar
                dtPicker.TimePopupButton.ToolTip = Resources.Common.ShowTimeview

                picker = dtPicker

            ElseIf isDate = True Then
                If _logger.IsDebugEnabled Then _logger.Debug("Control is Date")
                Dim dtPicker As New RadDatePicker
                dtPicker.ShowPopupOnFocus = True
                dtPicker.EnableTyping = True
                dtPicker.DatePopupButton.ToolTip = ""
                dtPicker.Calendar.FastNavigationSettings.TodayButtonCaption = Resources.Common.Today
                dtPicker.Calendar.FastNavigationSettings.CancelButtonCaption = Resources.Common.Cancel
                dtPicker.Calendar.FastNavigationSettings.DateIsOutOfRangeMessage = Resources.Common.DateIsOutOfRangeMessage
                dtPicker.DatePopupButton.ToolTip = Resources.Common.ShowCalendar

                picker = dtPicker

            ElseIf isTime = True Then
                If _logger.IsDebugEnabled Then _logger.Debug("Control is Time")
                Dim tPicker As New RadTimePicker
                tPicker.ShowPopupOnFocus = True
                tPicker.EnableTyping = True
                tPicker.TimeView.Interval = New TimeSpan(0, 30, 0)
                tPicker.TimeView.TimeFormat = "HH:mm:ss"
                tPicker.DateInput.DisplayDateFormat = "HH:mm:ss"
                tPicker.TimePopupButton.ToolTip = Resources.Common.ShowTimeview

                picker = tPicker

            Else
                Throw New Exception(Resources.ErrorString.InvalidControlProperty)
            End If

            'Set general properties for the datetime control
            picker.MinDate = Date.MinValue
            ' Together with MinDate, the accepted range covers every value that Date can hold.
            picker.MaxDate = Date.MaxValue
            picker.ID = "dt_" + _controlCount.ToString
            ' Embedded skins are turned off, so the styles for this skin must come from the site's
            ' own stylesheets.
            picker.Skin = "braraVio2010"
            picker.EnableEmbeddedSkins = False
            _controlCount += 1

            If Not DefaultFont Then
                If _logger.IsDebugEnabled Then _logger.Debug("control has custom font settings")
                ' The font handling matches the checkbox, but without CStr these values go through
                ' late binding. A missing key throws and no picker is added.
                picker.Style.Add("font-family", FontArray("FaceName"))
                picker.Style.Add("font-size", FontArray("Size") + "pt")

                If FontArray("Bold") = "True" Then
                    picker.Style.Add("font-weight", "bold")
                End If
                If FontArray("Italic") = "True" Then
                    picker.Style.Add("font-style", "italic")
                End If
                If FontArray("Underline") = "True" Then
                    picker.Style.Add("text-decoration", "underline")
                End If
                picker.Style.Add("color", ColorTranslator.ToHtml(ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
            Else
                If _logger.IsDebugEnabled Then _logger.Debug("control has default font settings")
                AddDefaultFont(picker)
            End If

            picker.Attributes.Add("fieldId", strId)
            picker.Attributes.Add("controlName", controlName)
            picker.Attributes.Add("fontPrq", fontPrq)
            picker.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)

            ' Unlike the other controls, no height is set here, so the picker keeps its own
            ' height.
            picker.Style.Add("POSITION", "absolute")
            If Not TypeOf addToControl Is Panel Then
                ' Unit.Parse reads the bare number as pixels, so "100px" becomes "104" and then
                ' "104px". Top is used unchanged.
                strLeft = System.Web.UI.WebControls.Unit.Parse(CStr(CInt(strLeft.Replace("px", "")) + 4)).ToString
            End If
            picker.Style.Add("left", strLeft)
            picker.Style.Add("top", strTop)
            picker.Style.Add("width", strWidth)
            addToControl.Controls.Add(picker)
        Catch ex As Exception
            ' Failures are logged at error level and swallowed, so the caller continues with the
            ' next control.
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating datetime control", ex)
        End Try
    End Sub
End Class
End Namespace
