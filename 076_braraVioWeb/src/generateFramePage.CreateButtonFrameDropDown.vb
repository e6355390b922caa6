' Builds absolutely positioned web controls for a generated layout page: a command button, a
' bordered frame with an optional caption, and either a plain drop-down list or an editable
' Telerik combo box. Each method takes its position and size as CSS length strings and styles text
' from a font Collection keyed FaceName, Size, Bold, Italic, Underline and Color, or calls
' AddDefaultFont instead. It then adds the new control to the Controls of the container it was
' given. When that container is not a Panel, the left position is shifted 4 pixels to the right.
' Both list variants take their IDs from the shared _controlCount counter, so IDs depend on the
' order of creation.
Imports System.Diagnostics
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web.SessionState
Imports System.Web.HttpServerUtility
Imports System.Web
Imports System.IO.File

Imports braraVio.Interop.DbServer


Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits Page


#Region "Private control functions"

    ''' <summary>
    ''' Chooses one of three looks in turn: an icon as background image when there is no text and
    ''' the icon file exists; otherwise the caption text; otherwise a default macro image. The whole
    ''' body is wrapped in Try, so a bad position string or a missing font key is only logged, and
    ''' no button is added if the failure happens before Controls.Add.
    ''' </summary>
    Private Sub CreateControlCommandButton(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, ByVal strHeight As String, ByVal strId As String, ByVal strText As String, ByVal strIcon As String, ByVal defaultFont As Boolean, ByVal FontArray As Microsoft.VisualBasic.Collection, ByVal addToControl As Object, ByVal controlName As String, ByVal toolTip As String, ByVal viewStateParserRequest As String, ByVal fontPrq As String, ByVal customOptions As String)
        Try
            If _logger.IsDebugEnabled Then _logger.Debug("Creating command button control")

            Dim commandButtonControl As New Button
            ' Button copies Attributes entries into the rendered HTML element as custom
            ' attributes, so client script can read these values.
            commandButtonControl.Attributes.Add("ViewStateParserRequest", viewStateParserRequest)
            commandButtonControl.Attributes.Add("fontPrq", fontPrq)
            commandButtonControl.Attributes.Add("customOptions", customOptions)
            ' Starts with no caption so that an icon-only button shows just its background image.
            commandButtonControl.Text = String.Empty

            Dim bShowImage As Boolean = False       ' True if user wants to show image on Command Button
            Dim strImagePath As String = String.Empty
            If _isGeneric = True Then
                ' Replace user-specific template dir e.g. \Templates\<user> with \Templates\ in order to make it generic
                Dim strResult() As String
                ' Everything after the first "\Templates\" in the layout path (Mono's MapPath gives "/") is reused. A path
                ' without that segment makes strResult(1) throw, which is logged below, and no
                ' button is added.
                strResult = Split(_layoutPath.Replace("/", "\"), "\Templates\")
                strImagePath = "Templates/" + strResult(1) + "/Icons/"
            Else
                ' Non-generic layouts take icons from the shared default icon folder, not from the
                ' template folder.
                strImagePath = "Library/Images/Icons/Default/"
            End If
            ' Check whether image exist or not
            Dim bImageExist As Boolean = File.Exists(Server.MapPath(strImagePath) + strIcon)
            If Not bImageExist AndAlso _logger.IsWarnEnabled Then
                _logger.WarnFormat("Image for command button not found => {0}", Server.MapPath(strImagePath) + strIcon)
            End If

            ' And does not short-circuit, so all three parts are evaluated and a Nothing strText
            ' or strIcon throws here; the Catch below logs it. Example: text "   " and existing
            ' icon "save.gif" give an image button, while text "OK" always gives a text button.
            If strText.Trim.Length = 0 And strIcon.Trim.Length <> 0 And bImageExist Then
                ' The folder is encoded with UrlPathEncode so its slashes are kept, and the icon
                ' file name is encoded with UrlEncode.
                commandButtonControl.Style.Add("background-image", "url('" + HttpUtility.UrlPathEncode(strImagePath) + HttpUtility.UrlEncode(strIcon) + "')")
                commandButtonControl.Style.Add("background-color", "transparent")
                commandButtonControl.Style.Add("background-repeat", "no-repeat")
                commandButtonControl.Style.Add("background-position", "center")
                commandButtonControl.Style.Add("padding", "0px")
                commandButtonControl.Style.Add("margin", "0px")
                ' Light top and left borders with black right and bottom borders draw a raised
                ' look around the image.
                commandButtonControl.Style.Add("border-top", "1px #eeeeee solid")
                commandButtonControl.Style.Add("border-left", "1px #eeeeee solid")
                commandButtonControl.Style.Add("border-right", "1px black solid")
                commandButtonControl.Style.Add("border-bottom", "1px black solid")
                bShowImage = True
            End If

            ' Example: empty text and a missing icon file skip the image branch and the text
            ' branch and fall through to the default macro image.
            If Not bShowImage Then
                If Not String.IsNullOrEmpty(strText) Then
                    If _logger.IsDebugEnabled Then _logger.Debug("Command button with text")
                    commandButtonControl.Text = strText
                    commandButtonControl.Enabled = True
                    If defaultFont = False Then
                        commandButtonControl.Style.Add("font-family", CStr(FontArray("FaceName")))
                        commandButtonControl.Style.Add("font-size", FontArray("Size") + "pt")

                        If FontArray("Bold") = "True" Then
                            commandButtonControl.Style.Add("font-weight", "bold")
                        End If

                        If FontArray("Italic") = "True" Then
                            commandButtonControl.Style.Add("font-style", "italic")
                        End If

                        If FontArray("Underline") = "True" Then
                            commandButtonControl.Style.Add("text-decoration", "underline")
                        End If

                        ' Color holds a Win32 integer value; FromWin32 reads its low byte as red,
                        ' so 255 becomes #FF0000 in HTML.
                        commandButtonControl.Style.Add("color", System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
                    Else
                        AddDefaultFont(commandButtonControl)
                    End If
                    commandButtonControl.Style.Add("margin", "0")
                    commandButtonControl.Style.Add("padding", "0")
                    commandButtonControl.Style.Add("text-align", "center")
                Else
                    If _logger.IsDebugEnabled Then _logger.Debug("Command button with no text and no image => adding default macro image")
                    commandButtonControl.CssClass = "MacroButtonImage"
                    commandButtonControl.Text = ""
                    commandButtonControl.Style.Add("background-image", "url(Library/Images/Icons/default.gif)")
                End If
            End If

            ' The clicked button's id comes back in CommandName, and CommandArgument (set below)
            ' marks it as a command button.
            commandButtonControl.CommandName = strId
            ' View state is off, so the button is fully rebuilt from these arguments on every
            ' request.
            commandButtonControl.EnableViewState = False

            'Hack. Different behaviour for Panel and Table in order to position control
            If TypeOf addToControl Is Panel Then
                commandButtonControl.Style.Add("POSITION", "absolute")
            Else
                commandButtonControl.Style.Add("POSITION", "absolute")
                ' strLeft must be a whole number, optionally ending in "px", or CInt throws; for
                ' example "120px" becomes "124px".
                strLeft = CType(CInt(strLeft.Replace("px", "")) + 4, String) + "px"
            End If

            commandButtonControl.Style.Add("left", strLeft)
            commandButtonControl.Style.Add("top", strTop)
            commandButtonControl.Style.Add("width", strWidth)
            commandButtonControl.Style.Add("height", strHeight)
            commandButtonControl.Style.Add("white-space", "normal")
            ' z-index 2 keeps the button above frames, which are placed at -1.
            commandButtonControl.Style.Add("z-index", "2")
            commandButtonControl.Attributes.Add("tooltipPrq", toolTip)
            commandButtonControl.Attributes.Add("controlName", controlName)
            commandButtonControl.CommandArgument = "CommandButton"
            ' addToControl is typed Object, so Controls is resolved at run time and any container
            ' with a Controls collection works.
            addToControl.Controls.Add(commandButtonControl)

            ' CheckHandler is called only after the button is already in the container.
            CheckHandler(commandButtonControl)
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the rest of the page is still built.
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating command button control", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the button method, only the caption evaluation is guarded; a position string that is
    ''' not a number throws out of this method.
    ''' </summary>
    Private Sub CreateControlFrame(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, _
            ByVal strHeight As String, ByVal strText As String, ByVal defaultFont As Boolean, ByVal FontArray As Microsoft.VisualBasic.Collection, _
            ByVal addToControl As Object, ByVal fontPrq As String, ByVal viewstateParserRequest As String, ByVal parserRequest As String)
        If _logger.IsDebugEnabled Then _logger.Debug("Creating frame control")

        ' Create the grouping (frame)
        Dim frameControl As New Panel
        frameControl.Style.Add("POSITION", "absolute")

        'Hack. Different behaviour for Panel and Table in order to position control
        If Not TypeOf addToControl Is Panel Then
            strLeft = CType(CInt(strLeft.Replace("px", "")) + 4, String) + "px"
        End If

        ' With Option Strict off, the number string plus an integer is added as a number. Example:
        ' top "100px" and height "50px" give top 106px and height 44px, and width gets 3 more
        ' pixels. The caption keeps the original top, so it sits over the frame's top border.
        frameControl.Style.Add("left", Unit.Parse(CInt(Strings.Replace(strLeft, "px", "") + 0)).ToString())
        frameControl.Style.Add("top", Unit.Parse(CInt(Strings.Replace(strTop, "px", "") + 6)).ToString())
        frameControl.Style.Add("width", Unit.Parse(CInt(Strings.Replace(strWidth, "px", "") + 3)).ToString())
        frameControl.Style.Add("height", Unit.Parse(CInt(Strings.Replace(strHeight, "px", "") - 6)).ToString())
        frameControl.BackColor = Drawing.Color.Transparent
        frameControl.BorderColor = Drawing.Color.Silver
        frameControl.BorderStyle = BorderStyle.Solid
        frameControl.BorderWidth = Unit.Pixel(1)
        ' A negative z-index draws the frame behind the controls it groups.
        frameControl.Style.Add("z-index", "-1")

        ' A caption is built when there is literal text or a parser request; the parser result,
        ' when present, replaces the text.
        If Not String.IsNullOrEmpty(strText) OrElse Not String.IsNullOrEmpty(parserRequest) Then
            If _logger.IsDebugEnabled Then _logger.Debug("Creating header text for frame")

            'Create header text
            Dim headerText As Label = New Label()
            headerText.Style.Add("POSITION", "absolute")
            headerText.Attributes.Add("fontPrq", fontPrq)
            headerText.Style.Add("padding-left", "2px")
            headerText.Style.Add("padding-right", "2px")
            HighlightAccesskey(strText)
            headerText.Text = strText
            headerText.Style.Add("white-space", "nowrap")
            headerText.Attributes.Add("nowrap", "nowrap")
            Try
                ' The request is HTML-decoded and then evaluated by the database parser. If that
                ' throws, the error is logged and the caption keeps strText.
                If Not String.IsNullOrEmpty(parserRequest) Then headerText.Text = _
                    _database.Parser.CreateRequest(HttpUtility.HtmlDecode(parserRequest), OrgDbCreateRequestEnum.orgDbCreateRequestDefault).Evaluate(OrgDbFieldEvalModesEnum.orgDbFieldEvalDefault).ToString()
            Catch ex As Exception
                If _logger.IsErrorEnabled Then _logger.Error("Exception while evaluating prq for frame", ex)
            End Try
            ' Example: left "20px" places the caption at 25px; for a non-Panel container, strLeft
            ' already includes the 4-pixel shift.
            headerText.Style.Add("left", Unit.Parse(CInt(Strings.Replace(strLeft, "px", "") + 5)).ToString())
            headerText.Style.Add("top", Unit.Parse(CInt(Strings.Replace(strTop, "px", "") + 0)).ToString())
            headerText.CssClass = "ClassFrameLabel"
            If defaultFont = False Then
                headerText.Style.Add("font-family", CStr(FontArray("FaceName")))
                headerText.Style.Add("font-size", FontArray("Size") + "pt")

                If FontArray("Bold") = "True" Then
                    headerText.Style.Add("font-weight", "bold")
                End If

                If FontArray("Italic") = "True" Then
                    headerText.Style.Add("font-style", "italic")
                End If

                If FontArray("Underline") = "True" Then
                    headerText.Style.Add("text-decoration", "underline")
                End If

                headerText.Style.Add("color", System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
            Else
                AddDefaultFont(headerText)
            End If

            ' If the evaluated caption is empty, only the frame is added. The caption is added
            ' before the frame, so it comes first in the container's Controls.
            If Not String.IsNullOrEmpty(headerText.Text) Then addToControl.Controls.Add(headerText)
        End If

        addToControl.Controls.Add(frameControl)
    End Sub

    ''' <summary>
    ''' Does nothing when strId is empty. No items are added here, and strHeight is applied only to
    ''' the plain list.
    ''' </summary>
    Private Sub CreateControlDropDownlist(ByVal strTop As String, ByVal strLeft As String, ByVal strWidth As String, _
                ByVal strHeight As String, ByVal strId As String, ByVal strText As String, ByVal DefaultFont As Boolean, _
                ByVal FontArray As Microsoft.VisualBasic.Collection, ByVal strType As String, ByVal addToControl As Object, _
                ByVal controlName As String, ByVal isDynamicArray As Boolean, ByVal fontPrq As String, ByVal editable As Boolean, _
                ByVal viewstateParserRequest As String, ByVal dynamicParserRequest As String)
        If _logger.IsDebugEnabled Then _logger.Debug("Creating DropdownList control")

        If Not String.IsNullOrEmpty(strId) Then
            If editable Then
                ' Here we have a combobox
                If _logger.IsDebugEnabled Then _logger.Debug("Creating editable dropdown list control")
                ' The outer panel carries the position and, with overflow hidden, clips the combo
                ' box to the given width.
                Dim outerPanel As New Panel
                Dim editableDropdownlist As New RadComboBox
                outerPanel.Controls.Add(editableDropdownlist)
                ' AllowCustomText lets the user type a value that is not in the list, and
                ' MarkFirstMatch highlights the first item that matches the typed text.
                editableDropdownlist.AllowCustomText = True
                editableDropdownlist.MarkFirstMatch = True
                editableDropdownlist.EnableScreenBoundaryDetection = True
                If DefaultFont = False Then
                    editableDropdownlist.Style.Add("font-family", CStr(FontArray("FaceName")))
                    editableDropdownlist.Style.Add("font-size", FontArray("Size") + "pt")
                    If FontArray("Bold") = "True" Then editableDropdownlist.Style.Add("font-weight", "bold")
                    If FontArray("Italic") = "True" Then editableDropdownlist.Style.Add("font-style", "italic")
                    If FontArray("Underline") = "True" Then editableDropdownlist.Style.Add("text-decoration", "underline")
                    editableDropdownlist.Style.Add("color", System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
                Else
                    AddDefaultFont(editableDropdownlist)
                End If

                ' The ID combines a fixed prefix with a counter shared with plain lists. Controls
                ' must be created in the same order on every request. Otherwise the IDs differ on
                ' postback, and SelectedIndexChanged and view state do not reach the recreated
                ' control.
                outerPanel.ID = "pnlcbo_" + _controlCount.ToString()
                editableDropdownlist.ID = "radcbo_" + _controlCount.ToString()
                _controlCount += 1
                ' Example: strType "F" and strId "12" give fieldId "F_12".
                editableDropdownlist.Attributes.Add("fieldId", strType + "_" + strId)
                editableDropdownlist.Attributes.Add("controlName", controlName)
                editableDropdownlist.Attributes.Add("fontPrq", fontPrq)
                ' CStr writes the Boolean as "True" or "False".
                editableDropdownlist.Attributes.Add("isDynamicArray", CStr(isDynamicArray))
                editableDropdownlist.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
                If Not TypeOf addToControl Is Panel Then
                    ' Unit.Parse accepts "120" or "120px" as 120 pixels, so the shifted value
                    ' becomes "124px".
                    Dim internalValue As Unit = Unit.Parse(strLeft) ' translates in pixels
                    Dim internalNumber As Double = internalValue.Value + 4
                    strLeft = internalNumber.ToString + "px"
                End If
                outerPanel.Style.Add("position", "absolute")
                outerPanel.Style.Add("left", Unit.Parse(strLeft).ToString())
                outerPanel.Style.Add("top", Unit.Parse(strTop).ToString())
                ' Only the width is set on the panel, so its height follows the combo box.
                outerPanel.Style.Add("width", Unit.Parse(strWidth).ToString())
                outerPanel.Style.Add("overflow", "hidden")
                editableDropdownlist.Width = Unit.Parse(strWidth)
                If isDynamicArray = True Then
                    ' AutoPostBack makes each change of selection post back at once, so the
                    ' handler runs right away.
                    AddHandler editableDropdownlist.SelectedIndexChanged, AddressOf Me.DropDownList_SelectedIndexChanged
                    editableDropdownlist.AutoPostBack = True
                End If
                addToControl.Controls.Add(outerPanel)
            Else
                Dim dropDown As New DropDownList

                If DefaultFont = False Then
                    dropDown.Style.Add("font-family", CStr(FontArray("FaceName")))
                    dropDown.Style.Add("font-size", FontArray("Size") + "pt")

                    If FontArray("Bold") = "True" Then
                        dropDown.Style.Add("font-weight", "bold")
                    End If

                    If FontArray("Italic") = "True" Then
                        dropDown.Style.Add("font-style", "italic")
                    End If

                    If FontArray("Underline") = "True" Then
                        dropDown.Style.Add("text-decoration", "underline")
                    End If

                    dropDown.Style.Add("color", System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromWin32(CInt(FontArray("Color")))).ToString)
                Else
                    AddDefaultFont(dropDown)
                End If

                ' Uses the same counter as the combo box; for example, counter 3 gives "a_3", and
                ' a combo box created next gets "radcbo_4".
                dropDown.ID = "a_" + _controlCount.ToString()
                _controlCount += 1

                dropDown.Attributes.Add("fieldId", strType + "_" + strId)
                dropDown.Attributes.Add("controlName", controlName)
                dropDown.Attributes.Add("fontPrq", fontPrq)
                dropDown.Attributes.Add("isDynamicArray", CStr(isDynamicArray))
                dropDown.Attributes.Add("ViewStateParserRequest", viewstateParserRequest)
                dropDown.Style.Add("POSITION", "absolute")

                'Hack. Different behaviour for Panel and Table in order to position control
                If Not TypeOf addToControl Is Panel Then
                    strLeft = CType(CInt(strLeft.Replace("px", "")) + 4, String) + "px"
                End If

                ' Left and top are used as given here, so they must already be valid CSS lengths.
                dropDown.Style.Add("left", strLeft)
                dropDown.Style.Add("top", strTop)
                dropDown.BorderWidth = Unit.Pixel(2)
                dropDown.BorderStyle = BorderStyle.Inset
                dropDown.Width = Unit.Parse(strWidth)
                dropDown.Height = Unit.Parse(strHeight)
                ' View state stays on so the list's items and selected value survive a postback.
                dropDown.EnableViewState = True
                If isDynamicArray = True Then
                    AddHandler dropDown.SelectedIndexChanged, AddressOf Me.DropDownList_SelectedIndexChanged
                    dropDown.AutoPostBack = True
                End If
                addToControl.Controls.Add(dropDown)
            End If
        End If
    End Sub
#End Region


End Class
End Namespace
