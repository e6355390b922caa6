Imports braraVio.Interop.DbServer
Imports System.Drawing
Imports System.Web
Imports System.Collections.Generic
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports braraVio.Utils
Imports braraVio.GuiControls
Imports log4net
Imports braraVio.Resources
Imports Telerik.Web.UI
Imports System.IO
Imports System.Text.RegularExpressions
Imports braraVio.Interop.BizProcess
Imports braraVio.Interop.Extensions

Namespace braraVio.Web
Partial Class generateFramePage
    Inherits System.Web.UI.Page

#Region " Member variables "

    ''' <summary>
    ''' Page-level context menu for document buttons whose field is still empty;
    ''' HandleButtonDocument adds the button as a target of this menu.
    ''' </summary>
    Protected WithEvents menuNewDocument As Telerik.Web.UI.RadContextMenu
    ''' <summary>
    ''' Page-level context menu for document buttons that already hold a link or a stored file;
    ''' HandleButtonDocument adds the button as a target of this menu.
    ''' </summary>
    Protected WithEvents menuExistingDocument As Telerik.Web.UI.RadContextMenu
#End Region

#Region " Private helper functions "

#Region "Document"
    ''' <summary>
    ''' Builds the client onclick script that opens a stored link in a new window. A null link is
    ''' treated as empty and the link is trimmed first. If the link starts with a javascript: or
    ''' vbscript: scheme, it is replaced by an empty string, so window.open receives an empty URL
    ''' instead.
    ''' </summary>
    Private Function GetLinkOpenScript(ByVal linkName As String) As String
        Dim target As String = If(linkName, String.Empty).Trim()
        ' The scheme test works on a copy with all whitespace and characters 0x00 to 0x1F removed.
        ' So "java" followed by a tab and "script:" is compared as "javascript:". The trimmed
        ' original is what gets emitted when it passes.
        Dim schemeCheck As String = Regex.Replace(target, "[\s\x00-\x1F]", "")
        If schemeCheck.StartsWith("javascript:", StringComparison.OrdinalIgnoreCase) OrElse schemeCheck.StartsWith("vbscript:", StringComparison.OrdinalIgnoreCase) Then
            target = String.Empty
        End If
        ' JavaScriptStringEncode escapes quotes and backslashes so the link cannot end the
        ' single-quoted literal. The trailing return false keeps the button from posting back.
        Return "window.open('" & HttpUtility.JavaScriptStringEncode(target) & "','','');return false;"
    End Function

    ''' <summary>
    ''' Turns a document field button into an icon button plus a 14px arrow button with its own
    ''' context menu. It reads the document stored in the current record's field named by the
    ''' button's fieldId attribute and picks an icon and state flags from its type. Then it builds
    ''' the arrow and menu in the same parent and finally sets the main button's click action. Any
    ''' exception is logged and swallowed, so the button can be left partly styled.
    ''' </summary>
    Private Sub HandleButtonDocument(ByRef myButton As System.Web.UI.WebControls.Button)
        Try
            Dim yIc As Integer = 80     'Basis Y des Buttons
            ' File name of the icon under Library/Images/Documents/. It starts as bigdoc.gif, may
            ' be replaced by a link icon or a per-extension icon, and becomes bigdoc_inaktiv.gif
            ' when the button is disabled.
            Dim sFN As String = "bigdoc.gif"
            Dim currentTable As String = ""
            Dim recOid As String = ""
            Dim toolTip As String = "Dokumentenverwaltung"
            ' Only set for URL documents; the open actions read LinkName from the document again
            ' rather than this variable.
            Dim linkName As String = "none"
            Dim fieldId As String = myButton.Attributes.Item("fieldId")

            Dim fieldExists As Boolean = False
            Dim isDocked As Boolean = False

            ' True only when the table is on a record and the field holds a value. An empty field
            ' leads to the upload/link menu further down.
            fieldExists = Not _table.Eof And (_table.Fields(fieldId).Value Is Nothing = False)
            ' canLink and canAdd start True and are not changed below. canDoc is set only for
            ' stored files, and isDocked only for web links.
            Dim canLink As Boolean = True
            Dim canDoc As Boolean = False
            Dim canAdd As Boolean = True

            Dim currentRowDoc As Document = Nothing

            If fieldExists Then
                currentRowDoc = _table.Fields(fieldId).Value
                Dim docType As OrgDbDocTypesEnum = currentRowDoc.Type
                currentTable = _table.Name
                recOid = _table.RecordOid
                ' A URL-type document is either a real web link (IsUrl, shown with the link icon
                ' and opened directly) or a stored file of that type, which is handled like
                ' FFT/RTF.
                If docType = OrgDbDocTypesEnum.orgDbDocTypeURL Then 'url
                    If currentRowDoc.IsUrl Then
                        sFN = "bigdoc_url.gif"
                        isDocked = True
                        linkName = currentRowDoc.LinkName.ToString
                    Else
                        Try

                            ' The icon name comes from the last three characters of the first
                            ' default extension, trimmed and lowercased. For example, ".pdf" gives
                            ' pdf.png and ".docx" gives ocx.png. The icon is used only if that
                            ' file exists; otherwise, or if the lookup throws, the default icon
                            ' stays.
                            If System.IO.File.Exists(Server.MapPath("Library/Images/Documents/") & Trim(Right(currentRowDoc.DefaultExtension(0), 3)).ToLower & ".png") Then
                                sFN = Trim(Right(currentRowDoc.DefaultExtension(0), 3)).ToLower & ".png"
                            End If

                        Catch ex As Exception
                            'Do nothing - Fehler verursacht kein Problem
                        End Try
                        ' canDoc marks a stored file, so the main button will open the download
                        ' popup.
                        canDoc = True
                    End If
                ElseIf docType = OrgDbDocTypesEnum.orgDbDocTypeFFT OrElse docType = OrgDbDocTypesEnum.orgDbDocTypeRTF Then
                    ' FFT and RTF documents get the same extension-based icon lookup. Any other
                    ' document type keeps the default icon and flags, so the main button below
                    ' gets the upload action.
                    Try
                        If System.IO.File.Exists(Server.MapPath("Library/Images/Documents/") & Trim(Right(currentRowDoc.DefaultExtension(0), 3)).ToLower & ".png") Then
                            sFN = Trim(Right(currentRowDoc.DefaultExtension(0), 3)).ToLower & ".png"
                        End If
                    Catch ex As Exception
                        'Do nothing - Fehler verursacht kein Problem
                    End Try
                    canDoc = True
                End If
            End If



            ' Because canAdd is never cleared, this block runs on every call and always adds the
            ' arrow button and its menu.
            If canAdd Then
                Dim iBtn As New System.Web.UI.WebControls.Button
                iBtn.Style.Add("margin", "0")
                iBtn.Style.Add("padding", "0")
                iBtn.Style.Add("position", "absolute")
                iBtn.Text = ""
                iBtn.Style.Add("background-image", "url(Library/Images/Icons/pfeilDown.gif)")
                iBtn.Style.Add("background-repeat", "no-repeat")
                iBtn.Style.Add("background-position", "left bottom")
                iBtn.Style.Add("cursor", "pointer")
                iBtn.ToolTip = ""

                ' IDs come from the page's running _controlCount, which is incremented after each
                ' use. The arrow gets docBtn_n and the menu docContext_n+1, so generated controls
                ' do not collide.
                iBtn.ID = "docBtn_" & _controlCount.ToString()
                _controlCount += 1

                Dim arrowHeight As String = myButton.Style.Item("height")
                Dim arrowTop As String = myButton.Style.Item("top")
                ' The arrow is placed inside the original footprint. With left 100px and width
                ' 60px, the arrow sits at 146px and the main button shrinks to 46px, so together
                ' they still span 100 to 160px. Both styles must be integer "NNpx" values, or CInt
                ' throws and the catch below ends the method.
                Dim arrowLeft As String = CStr(CInt(myButton.Style.Item("width").Replace("px", "")) + CInt(myButton.Style.Item("left").Replace("px", "")) - 14) & "px"
                Dim myNewWidth As String = CStr(CInt(myButton.Style.Item("width").Replace("px", "")) - 14) & "px"
                ' Removing before adding makes the new width replace the old entry.
                myButton.Style.Remove("width")
                myButton.Style.Add("width", myNewWidth)
                iBtn.Style.Add("height", arrowHeight)
                iBtn.Style.Add("top", arrowTop)
                iBtn.Style.Add("left", arrowLeft)
                iBtn.Width = System.Web.UI.WebControls.Unit.Parse("14px")

                ' Adding to the same parent keeps the absolutely positioned arrow in the same
                ' container as the button it is measured from.
                myButton.Parent.Controls.Add(iBtn)
                Dim cmenu As New Telerik.Web.UI.RadContextMenu()
                cmenu.ID = "docContext_" & _controlCount.ToString()
                _controlCount += 1
                ' The control target binds the context menu to the arrow button by its server ID.
                Dim arrowTarget As New Telerik.Web.UI.ContextMenuControlTarget()
                arrowTarget.ControlID = iBtn.ID
                cmenu.Targets.Add(arrowTarget)


                ' Three menu layouts are built here. A link gets Open, a separator and Delete
                ' link. A stored file gets Save as, a separator and Delete. An empty field gets
                ' upload-file and link-address entries. Both delete items call the client function
                ' jsdelDocument with the field ID.
                If fieldExists Then
                    If currentRowDoc.IsUrl Then
                        Dim cMenuItem1 As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Verknüpfung löschen")
                        cMenuItem1.Attributes.Add("onclick", "jsdelDocument('" & fieldId & "'); return false;")


                        Dim cMenuItem2a As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Öffnen")
                        ' Uses the same scheme-filtered script as the main button, so the menu
                        ' opens links the same way.
                        cMenuItem2a.Attributes.Add("onclick", GetLinkOpenScript(CStr(currentRowDoc.LinkName)))

                        Dim cMenuItemSep As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem()
                        cMenuItemSep.IsSeparator = True

                        cmenu.Items.Add(cMenuItem2a)
                        cmenu.Items.Add(cMenuItemSep)
                        cmenu.Items.Add(cMenuItem1)
                    Else
                        Dim cMenuItem1 As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Löschen")
                        cMenuItem1.Attributes.Add("onclick", "jsdelDocument('" & fieldId & "'); return false;")

                        Dim cMenuItem2c As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Speichern unter...")
                        cMenuItem2c.ImageUrl = "Library/Images/braraVio/saveas.png"
                        ' The download popup receives table, field and record oid in the query
                        ' string. The fixed window name DocumentManager makes repeated clicks
                        ' reuse one popup window.
                        cMenuItem2c.Attributes.Add("onclick", "window.open('Library/Plugin/DocumentManager.aspx?download=1&table=" & _table.Name & "&field=" & fieldId & "&recordoid=" & _table.RecordOid & "', 'DocumentManager', 'width=400,height=280,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")

                        Dim cMenuItemSep As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem()
                        cMenuItemSep.IsSeparator = True

                        cmenu.Items.Add(cMenuItem2c)
                        cmenu.Items.Add(cMenuItemSep)
                        cmenu.Items.Add(cMenuItem1)
                    End If

                Else


                    ' The upload entry and the link entry below open the identical upload=1 URL
                    ' with the same window size.
                    Dim cMenuItem2a As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Vorhandenes Dokument in die Datenbank kopieren...")
                    cMenuItem2a.ImageUrl = "Library/Images/braraVio/createdoc.png"
                    cMenuItem2a.Attributes.Add("onclick", "window.open('Library/Plugin/DocumentManager.aspx?upload=1&table=" & _table.Name & "&field=" & fieldId & "&recordoid=" & _table.RecordOid & "', 'DocumentManager', 'width=400,height=120,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")

                    Dim cMenuItem2b As Telerik.Web.UI.RadMenuItem = New Telerik.Web.UI.RadMenuItem("Vorhandene Internet-Adresse verknüpfen...")
                    cMenuItem2b.ImageUrl = "Library/Images/braraVio/url.png"
                    cMenuItem2b.Attributes.Add("onclick", "window.open('Library/Plugin/DocumentManager.aspx?upload=1&table=" & _table.Name & "&field=" & fieldId & "&recordoid=" & _table.RecordOid & "', 'DocumentManager', 'width=400,height=120,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")

                    cmenu.Items.Add(cMenuItem2a)
                    cmenu.Items.Add(cMenuItem2b)
                End If
                ' The menu is added to the page tree before its ClientID is read below.
                myButton.Parent.Controls.Add(cmenu)

                ' ClientID is read only after the menu sits in the control tree, because ASP.NET
                ' derives it from the naming container. showMenu receives that ID and the click
                ' event.
                iBtn.OnClientClick = "showMenu('" & cmenu.ClientID & "',event);return false;"
                ' With no current record, the arrow stays visible but is disabled and has no click
                ' script.
                If _table.Eof Then
                    iBtn.Enabled = False
                    iBtn.OnClientClick = ""
                End If


            End If

            If canLink Then
                yIc += 50
            End If
            If isDocked Then
                yIc += 50
            End If
            If canDoc Then
                yIc += 50
            End If
            If canLink Or isDocked Or canDoc Then
                myButton.Enabled = True

            Else
                myButton.Enabled = False
                sFN = "bigdoc_inaktiv.gif"

                myButton.Attributes.Add("onclick", "return false;")
            End If

            ' With no current record, the button is forced into the disabled state with the
            ' inactive icon, whatever the flags said above.
            If _table.Eof Then
                myButton.Enabled = False
                sFN = "bigdoc_inaktiv.gif"
                myButton.Attributes.Add("onclick", "return false;")
            End If

            ' The icon is applied after the Eof override, so disabled buttons show
            ' bigdoc_inaktiv.gif.
            myButton.Style.Add("background-image", "url(Library/Images/Documents/" & sFN & ")")
            myButton.Style.Add("background-position", "center")
            myButton.Style.Add("background-repeat", "no-repeat")
            myButton.Style.Add("cursor", "pointer")
            myButton.Style.Add("padding", "0px")
            myButton.Style.Add("margin", "0px")
            myButton.Style.Add("border", "1px white outset")
            myButton.ToolTip = toolTip


            ' Enabled buttons with a link or stored file become targets of menuExistingDocument. A
            ' left click then opens the link directly, or opens the download popup for a stored
            ' file. Buttons with neither become targets of menuNewDocument and open the upload
            ' popup.
            If myButton.Enabled = True Then

                If isDocked OrElse canDoc Then
                    Dim existingDocumentTarget As New Telerik.Web.UI.ContextMenuControlTarget()
                    existingDocumentTarget.ControlID = myButton.ID
                    menuExistingDocument.Targets.Add(existingDocumentTarget)


                    If isDocked Then
                        myButton.OnClientClick = GetLinkOpenScript(CStr(currentRowDoc.LinkName))
                    Else
                        myButton.OnClientClick = "window.open('Library/Plugin/DocumentManager.aspx?download=1&table=" & _table.Name & "&field=" & fieldId & "&recordoid=" & _table.RecordOid & "', 'DocumentManager', 'width=400,height=280,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;"
                    End If


                Else
                    If canLink Then
                        Dim newDocumentTarget As New Telerik.Web.UI.ContextMenuControlTarget()
                        newDocumentTarget.ControlID = myButton.ID
                        menuNewDocument.Targets.Add(newDocumentTarget)

                        myButton.OnClientClick = "window.open('Library/Plugin/DocumentManager.aspx?upload=1&table=" & _table.Name & "&field=" & fieldId & "&recordoid=" & _table.RecordOid & "', 'DocumentManager', 'width=400,height=120,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;"

                    End If

                End If
            End If

        Catch ex As Exception
            ' Errors are logged at Error level and not rethrown, so the rest of the page still
            ' renders.
            If _logger.IsErrorEnabled Then _logger.Error("Exception", ex)
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Strips parentheses, hyphens and spaces from a phone number, so "(030) 123-45 67" becomes
    ''' "0301234567". Other characters such as "+" or "/" are kept, and a null input would throw.
    ''' </summary>
    Private Function ConvertPhoneNumber(number As String) As String
        number = number.Replace("(", "")
        number = number.Replace(")", "")
        number = number.Replace("-", "")
        number = number.Replace(" ", "")
        Return number
    End Function


    ''' <summary>
    ''' Returns the URL prefix used to dial a number. It is read from the current user's private
    ''' property OSWEBCL_TelUrl. If reading that property throws, the session value TelUrl is used
    ''' instead. An empty result makes every dial button greyed out.
    ''' </summary>
    Private Function GetTelephonieString() As String
        Dim telSessionString As String = String.Empty

        Try
            telSessionString = _database.Users.CurrentUser.PrivateProperties("OSWEBCL_TelUrl").Value
        Catch ex As Exception
            telSessionString = ReadSession("TelUrl")
        End Try

        Return telSessionString
    End Function

    ''' <summary>
    ''' Configures a generated button according to its CommandArgument. "CommandButton" gets a
    ''' tooltip and then a handler, a plugin popup or a dialer action. "Document" is passed to
    ''' HandleButtonDocument. "PopupTextbox" becomes a memo icon button. Other values are left
    ''' unchanged. All exceptions are logged at Fatal level and swallowed.
    ''' </summary>
    Private Sub FillControlButton(ByVal control As System.Web.UI.WebControls.Button, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        Try

            Dim tButton As System.Web.UI.WebControls.Button = control

            Dim currentTable As braraVio.Interop.DbServer.Table = _table

            ' For command buttons, the customOptions attribute holds property settings that are
            ' read only for the SendSms plugin.
            If tButton.CommandArgument = "CommandButton" Then

                'Eigenschaften holen
                Dim callString As String = control.Attributes("customOptions")

                'ToolTip
                Dim tooltipPrq As String = tButton.Attributes("tooltipPrq")
                If Not String.IsNullOrEmpty(tooltipPrq) Then
                    Try
                        ' The tooltipPrq attribute is stored HTML-encoded. It is decoded, parsed
                        ' as a statement and evaluated in read mode. If that fails, the existing
                        ' tooltip stays and a warning is logged.
                        tButton.ToolTip = _database.Parser.CreateRequest(HttpUtility.HtmlDecode(tooltipPrq), OrgDbCreateRequestEnum.orgDbPrqFromStatement).Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                    Catch ex As Exception
                        If _logger.IsWarnEnabled Then _logger.Warn("Exception while evaluating tooltip prq for commandbutton", ex)
                    End Try

                End If

                Dim handlerName As String = tButton.CommandName

                ' When CheckHandler returns True, the button is left as it is after the tooltip
                ' step.
                If CheckHandler(tButton) Then
                    'DO NOTHING
                Else

                    ' The plugin path needs a page named after CommandName under Library/Plugin
                    ' and a current record. AndAlso checks _table for Nothing before reading Eof.
                    ' Any other case falls through to the dialer handling.
                    If File.Exists(Server.MapPath("Library/Plugin/").ToString + handlerName.ToString + ".aspx") AndAlso Not _table Is Nothing AndAlso Not _table.Eof Then

                        ' SendSms also reads PresetText and RecipientNumber from customOptions via
                        ' DataSupport.GetPropertyValue and passes them URL-encoded as txt and num.
                        If handlerName = "SendSms" Then
                            Dim preset As String = DataSupport.GetPropertyValue(callString, "PresetText")
                            Dim recipientNumber As String = DataSupport.GetPropertyValue(callString, "RecipientNumber")

                            tButton.Attributes.Add("onClick", "window.open('Library/Plugin/" + handlerName.ToString + ".aspx?table=" & _table.Name & "&recordoid=" & _table.RecordOid & "&txt=" & HttpUtility.UrlEncode(preset) & "&num=" & HttpUtility.UrlEncode(recipientNumber) & "', 'TechInfo', 'width=400,height=280,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")
                        Else
                            tButton.Attributes.Add("onClick", "window.open('Library/Plugin/" + handlerName.ToString + ".aspx?table=" & _table.Name & "&recordoid=" & _table.RecordOid & "', 'TechInfo', 'width=400,height=280,left=0,top=0,scrollbars=auto,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")
                        End If

                        tButton.Style.Add("cursor", "pointer")
                        ' A button without text gets a light grey background so it is still
                        ' visible.
                        If String.IsNullOrEmpty(tButton.Text) Then
                            tButton.Style.Add("background-color", "#f5f5f5")
                        End If
                    Else
                        'Dialer?
                        Dim originNum As String = String.Empty
                        ' dialerStatus ends True only when the field holds a number and a
                        ' telephony prefix exists. Any handler name not listed below leaves it
                        ' False, so that button is greyed and disabled.
                        Dim dialerStatus As Boolean = False
                        Dim telephonieString As String = GetTelephonieString()

                        ' Each case reads one phone field of the current record in read mode. For
                        ' example, a prefix "tel:" and Telefon1 "(030) 123-45" yield
                        ' location.href='tel:03012345'.
                        Select Case handlerName
                            Case "DialAdressenTelefon1"
                                originNum = _database.Parser.CreateRequest("Adressen->Telefon1").Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                                If Not String.IsNullOrEmpty(originNum) Then
                                    dialerStatus = True
                                    If Not String.IsNullOrEmpty(telephonieString) Then
                                        ' The prefix and the normalized number are
                                        ' JavaScript-encoded together, so quotes in either cannot
                                        ' end the string literal.
                                        tButton.OnClientClick = "location.href='" & HttpUtility.JavaScriptStringEncode(telephonieString & ConvertPhoneNumber(originNum)) & "';return false;"
                                    Else
                                        dialerStatus = False
                                    End If
                                    tButton.Style.Add("background-color", "#f5f5f5")
                                End If
                            Case "DialAdressenTelefon2"
                                originNum = _database.Parser.CreateRequest("Adressen->Telefon2").Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                                If Not String.IsNullOrEmpty(originNum) Then
                                    dialerStatus = True
                                    If Not String.IsNullOrEmpty(telephonieString) Then
                                        tButton.OnClientClick = "location.href='" & HttpUtility.JavaScriptStringEncode(telephonieString & ConvertPhoneNumber(originNum)) & "';return false;"
                                    Else
                                        dialerStatus = False
                                    End If
                                    tButton.Style.Add("background-color", "#f5f5f5")
                                End If
                            Case "DialAnsprechpartnerTelMobil"
                                originNum = _database.Parser.CreateRequest("Ansprechpartner->TelefonMobil").Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                                If Not String.IsNullOrEmpty(originNum) Then
                                    dialerStatus = True
                                    If Not String.IsNullOrEmpty(telephonieString) Then
                                        tButton.OnClientClick = "location.href='" & HttpUtility.JavaScriptStringEncode(telephonieString & ConvertPhoneNumber(originNum)) & "';return false;"
                                    Else
                                        dialerStatus = False
                                    End If
                                    tButton.Style.Add("background-color", "#f5f5f5")
                                End If
                            Case "DialAnsprechpartnerTel"
                                originNum = _database.Parser.CreateRequest("Ansprechpartner->Telefon").Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                                If Not String.IsNullOrEmpty(originNum) Then
                                    dialerStatus = True
                                    If Not String.IsNullOrEmpty(telephonieString) Then
                                        tButton.OnClientClick = "location.href='" & HttpUtility.JavaScriptStringEncode(telephonieString & ConvertPhoneNumber(originNum)) & "';return false;"
                                    Else
                                        dialerStatus = False
                                    End If
                                    tButton.Style.Add("background-color", "#f5f5f5")
                                End If
                        End Select

                        ' The filter entries and opacity 0.3 make the button look faded, and
                        ' Enabled=False stops it from being clicked.
                        If dialerStatus = False Then 'grey button
                            tButton.Style.Add("filter", "Gray()")
                            tButton.Style.Add("filter", "alpha(opacity=30)")
                            tButton.Style.Add("opacity", "0.3")
                            tButton.Enabled = False
                        End If

                    End If
                End If
            ElseIf tButton.CommandArgument.ToString = "Document" Then
                Me.HandleButtonDocument(tButton)
            ElseIf tButton.CommandArgument.ToString = "PopupTextbox" Then
                ' Unlike the other branches, the memo button uses its own ID as the field ID
                ' rather than a fieldId attribute.
                Dim fieldId As String = tButton.ID
                Dim sFN As String = "memo.gif"
                If currentTable.Eof = False Then
                    ' The active memo icon appears only if the trimmed field value is non-empty; a
                    ' value of only spaces keeps memo.gif.
                    If Trim(CStr(currentTable.Fields(fieldId).SpecialValue(valueMode))).Length > 0 Then sFN = "memo_aktiv.gif"
                End If

                'ToolTip
                Dim tooltipPrq As String = tButton.Attributes("tooltipPrq")
                If Not String.IsNullOrEmpty(tooltipPrq) Then
                    Try
                        tButton.ToolTip = _database.Parser.CreateRequest(HttpUtility.HtmlDecode(tooltipPrq), OrgDbCreateRequestEnum.orgDbPrqFromStatement).Evaluate(OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ)
                    Catch ex As Exception
                        If _logger.IsWarnEnabled Then _logger.Warn("Exception while evaluating tooltip prq for popuptextbox", ex)
                    End Try
                End If

                ' The memo popup needs Memo.aspx under Library/Plugin and a current record.
                ' Otherwise the click only returns false, which prevents a postback.
                If File.Exists(Server.MapPath("Library/Plugin/").ToString + "Memo.aspx") And (_table Is Nothing = False) And (_table.Eof = False) Then
                    tButton.Attributes.Add("onClick", "window.open('Library/Plugin/Memo.aspx?table=" & _table.Name & "&recordoid=" & _table.RecordOid & "&field=" & fieldId & "', 'Memo', 'width=400,height=280,left=0,top=0,scrollbars=yes,status=no,toolbar=no,resizable=yes,menubar=no,location=no'); return false;")
                Else
                    tButton.Attributes.Add("onClick", "return false;")
                End If

                tButton.Style.Add("background-image", "url(Library/Images/Icons/" & sFN & ")")
                tButton.Style.Add("background-position", "center center")
                tButton.Style.Add("background-repeat", "no-repeat")
                tButton.Style.Add("padding", "0px")
                tButton.Style.Add("margin", "0px")
                tButton.Style.Add("border", "1px white outset")

            End If

            ' Only the local reference is cleared; _table itself is unaffected.
            currentTable = Nothing
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling radiobuttonlist with data", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a checkbox from its field on the current record, then decides whether it is enabled,
    ''' then applies the field's default value for new records. Hidden checkboxes are skipped
    ''' entirely. Errors are logged at Fatal level and swallowed.
    ''' </summary>
    Private Sub FillControlCheckbox(ByVal control As System.Web.UI.WebControls.CheckBox, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        Try
            Dim currentTable As braraVio.Interop.DbServer.Table = _table

            If Not control.Visible Then Return

            Dim fieldId As String = control.Attributes.Item("fieldId")

            ' The field's value in the given evaluation mode is converted to Boolean for Checked.
            If currentTable.Eof = False AndAlso currentTable.Fields(fieldId) Is Nothing = False Then
                control.Checked = currentTable.Fields(fieldId).SpecialValue(valueMode)
            End If

            ' ViewState must contain isNew. Without a record on a page that is not new, the
            ' checkbox is disabled and cleared; in every other case it is enabled.
            If currentTable.Eof And CStr(ViewState.Item("isNew").ToString) = "False" Then
                control.Enabled = False
                control.Checked = False
            Else
                control.Enabled = True
            End If

            ' A field marked NoInput or NoUpdate disables the checkbox regardless of the step
            ' above.
            If currentTable.Fields(fieldId).NoInput = True OrElse currentTable.Fields(fieldId).NoUpdate = True Then
                control.Enabled = False
            End If

            ' Defaults apply to a new record, or when override is set on a page flagged new in
            ' ViewState.
            If _newRecord = True Or (override And ViewState.Item("isNew") = "True") Then

                If _table.Fields(fieldId).DefaultValuePrq Is Nothing = False Then
                    Dim prq As String = _table.Fields(fieldId).DefaultValuePrq.Expression

                    If Not String.IsNullOrEmpty(prq) Then
                        ' The default expression's result goes through CBool. "True" checks the
                        ' box, and a value CBool cannot convert throws into the catch below.
                        Dim args As String = _table.Fields(fieldId).DefaultValuePrq.Evaluate(valueMode)
                        control.Checked = CBool(args)
                    End If
                End If
            End If

            currentTable = Nothing
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling checkbox with data", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets one radio button of a group. Calls for the buttons of a group share the page fields
    ''' _rdbFound and _dynamicRadioButton. So the order of calls decides which button gets the
    ''' default selection on a new record.
    ''' </summary>
    Private Sub FillControlRadioButton(ByVal control As System.Web.UI.WebControls.RadioButton, ByVal override As Boolean, ByVal valueMode As OrgDbFieldEvalModesEnum, ByVal objectWithControls As Object)
        Try
            Dim currentTable As braraVio.Interop.DbServer.Table = _table

            If Not control.Visible Then Return

            ' Without a record on a page that is not new, the button is disabled and left
            ' untouched otherwise. On a new page it is enabled. With a record, Enabled is not
            ' changed here.
            If currentTable.Eof AndAlso Me.ViewState.Item("isNew") = "False" Then
                control.Enabled = False
                Return
            ElseIf currentTable.Eof AndAlso Me.ViewState.Item("isNew") = "True" Then
                control.Enabled = True
            End If

            Dim fieldId As String = control.Attributes.Item("fieldId")
            Dim indexId As String = control.Attributes.Item("indexId")
            Dim noButtonText As String = control.Attributes.Item("noButtonText")

            ' Filled from the record, only the record's button stays checked (not the one posted).
            If override Then control.Checked = False
            ' A button is checked when its Text equals the field's value. With buttons "Ja" and
            ' "Nein" and a value of "Ja", only "Ja" is checked. This happens only on first load or
            ' when override is set, so otherwise the posted selection stands.
            If (Me.Page.IsPostBack = False Or override) _
               AndAlso String.IsNullOrEmpty(fieldId) = False AndAlso currentTable.Fields(fieldId).SpecialValue(valueMode) = control.Text Then
                control.Checked = True
                _rdbFound = True

                ' For buttons from a dynamic array, the matching index is also selected in the
                ' field's LookupValues, keeping the lookup position in step with the checked
                ' button.
                If String.IsNullOrEmpty(indexId) = False Then
                    If Not control.Attributes.Item("isDynamicArray") Is Nothing AndAlso CBool(control.Attributes.Item("isDynamicArray")) Then
                        currentTable.Fields(fieldId).LookupValues.SelectIndex(CInt(indexId))
                    End If
                End If
            End If

            ' On a new page with no match so far, and no dynamic buttons, the first button
            ' processed in the pass becomes the checked default.
            If (Me.Page.IsPostBack = False Or override) AndAlso Me.ViewState.Item("isNew") = "True" And _dynamicRadioButton = False And _rdbFound = False Then
                control.Checked = True
                _rdbFound = True
            End If
            ' For a new record every button ends unchecked, overriding both steps above.
            If _newRecord = True Then control.Checked = False

            currentTable = Nothing
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling radiobutton with data", ex)
        End Try
    End Sub


#End Region

End Class
End Namespace
