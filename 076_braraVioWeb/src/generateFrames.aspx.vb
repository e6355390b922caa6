Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Xml
Imports log4net
Imports braraVio.Web.ConfigSupport
Namespace braraVio.Web
''' <summary>
''' Builds the HTML frameset page for a logged-in session from a layout description, writes it as
''' the whole response, and ends the request. Page_Load checks the session, then joins the InitPage
''' head, the frameset from XMLtoHTML and the ClosePage tail. XMLtoHTML finds the requested
''' workspace in the XML and hands it to CreateFrameSet, which calls CreateFrame for each cell;
''' CreateFrame recurses into CreateFrameSet for nested layouts. The first table frame visited is
''' stored in _firstFrameName, and the toolbar URL's %%tableName%% placeholder is replaced only
''' after the whole string is built. A Plugin request yields one filtered plugin frame instead of a
''' layout.
''' </summary>
Public Class generateFrames
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Taken from the WorkspaceGroup query value; XMLtoHTML matches it against each group's Name
    ''' attribute, so when the value is absent only groups with an empty Name match.
    ''' </summary>
    Private _activeWorkspaceGroup As String = String.Empty
    Private _layoutPath As String = String.Empty
    Private _fullConfigFile As String = String.Empty
    ''' <summary>
    ''' Read from the session; when true, both the layout XML and the navigation width come from
    ''' config.xml on disk, otherwise the layout comes from the embedded resource.
    ''' </summary>
    Private _isGeneric As Boolean = False
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(generateFrames))
    ''' <summary>
    ''' Incremented once per column element in CreateFrameSet, across all nesting levels.
    ''' </summary>
    Private _counter As Integer = 0
    Private _firstFrameName As String = String.Empty
    ''' <summary>
    ''' Cleared by the first WorkSpaceColumnFrame, so only that frame gets active=true in its URL.
    ''' </summary>
    Private _isFirstFrame As Boolean = True

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        If (Not Session.Contents.Item("Login") Is Nothing AndAlso CBool(Session.Contents.Item("Login"))) Then
            If _logger.IsDebugEnabled Then
                _logger.Debug("Creating frameset")
            End If
            _isGeneric = CBool(Session.Contents.Item("mGeneric"))
            _layoutPath = CStr(Session.Contents.Item("mLayoutPath"))
            ' The existence of this file gates the page in both modes, even though non-generic
            ' mode reads its layout from the resource.
            _fullConfigFile = _layoutPath + "\config.xml"

            If IO.File.Exists(_fullConfigFile) Then


                Dim strHTML As String = String.Empty
                Dim workspace As String

                strHTML = strHTML & InitPage()
                ' The VB Trim function returns an empty string for Nothing, so a missing key
                ' simply leaves the group empty.
                If Trim(Request.QueryString("WorkspaceGroup")).Length > 0 Then
                    _activeWorkspaceGroup = Request.QueryString("WorkspaceGroup").ToString
                End If
                ' Plugin takes precedence over Layout; the xxPLUGINxx= prefix tells XMLtoHTML to
                ' emit a plugin frame rather than look up a layout.
                If (Not String.IsNullOrEmpty(Request.QueryString("Plugin"))) Then
                    strHTML = strHTML & XMLtoHTML("xxPLUGINxx=" & Request.QueryString("Plugin"))
                ElseIf Trim(Request.QueryString("Layout")).Length > 0 Then
                    workspace = Request.QueryString("Layout")
                    Select Case workspace
                        Case "org_Alarm"
                            Response.Write("alarme")
                            Response.End()
                        Case Else
                            strHTML = strHTML & XMLtoHTML(workspace)
                    End Select
                Else
                    ' Welcome writes its own frameset and ends the response, so the head already
                    ' in strHTML is never sent and the lines below do not run.
                    Welcome("200", "Welcome")
                End If
                strHTML = strHTML & ClosePage()
                Response.Clear()
                ' Must come after XMLtoHTML, because _firstFrameName is set only while CreateFrame
                ' runs; if no table frame was produced, the placeholder becomes an empty string.
                strHTML = strHTML.Replace("%%tableName%%", _firstFrameName)
                Response.Write(strHTML)
                Response.End()
            Else
                Response.Write("Error: config.xml not found !")
            End If
        Else
            Dim str As String = ""
            str = str & "Fehler: Sie sind nicht angemeldet oder Ihre Session ist abgelaufen.<br />"
            str = str & "Sie werden auf die Anmeldeseite weitergeleitet ... " & Session.SessionID
            Response.Write(str)
            Response.Write("<script language=""JavaScript"">top.location.href = 'login.aspx?logout=true'</script>")
        End If
    End Sub

    ''' <summary>
    ''' The decoded URL is checked by IsPluginUrlAllowed and replaced by an empty src when rejected;
    ''' HtmlAttributeEncode keeps quotes from ending the src attribute.
    ''' </summary>
    Private Function Plugin(ByVal pluginUrl As String) As String
        pluginUrl = System.Web.HttpUtility.UrlDecode(pluginUrl).Trim()
        If Not IsPluginUrlAllowed(pluginUrl) Then
            pluginUrl = String.Empty
        End If
        Dim content As String = String.Empty
        content = "<frame src=""" & System.Web.HttpUtility.HtmlAttributeEncode(pluginUrl) & """ name=""__OSWEBCL_Plugin""></frame>"
        Return content
    End Function

    ''' <summary>
    ''' Rejects control characters and unparsable strings; an absolute URI passes only with the http
    ''' or https scheme.
    ''' </summary>
    Private Shared Function IsPluginUrlAllowed(ByVal url As String) As Boolean
        For Each c As Char In url
            If Char.IsControl(c) Then Return False
        Next
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(url, UriKind.RelativeOrAbsolute, parsed) Then Return False
        If parsed.IsAbsoluteUri Then
            Return parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps
        End If
        ' A relative URL passes only if no colon appears before the first slash, question mark or
        ' hash. For example, "page.aspx?x=a:b" passes, while "foo:bar/x" fails.
        Dim endOfPath As Integer = url.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        Dim head As String = If(endOfPath < 0, url, url.Substring(0, endOfPath))
        Return head.IndexOf(":"c) < 0
    End Function


    Private Function XMLtoHTML(ByVal workspace As String) As String
        Dim strHTML As String = String.Empty
        ' The default column width is 115; a configured SelectViewWidth of "200" gives "205". A
        ' non-numeric value makes CInt throw, and the empty Catch keeps 115.
        Dim width As String = "115"
        Dim useToolbar As Boolean = True

        Dim doc As XmlDocument
        If _isGeneric Then
            doc = WebSupport.LoadXmlDocumentFromFile(_fullConfigFile)
        Else
            doc = New XmlDocument()
            doc.LoadXml(Resources.Static2.Config)
        End If
        If _isGeneric Then
            Try
                Dim configuredWidth As String = ConfigSupport.GetConfigValue(_fullConfigFile, "Config", "SelectViewWidth")
                If Not configuredWidth Is Nothing Then width = (CInt(configuredWidth) + 5).ToString()
            Catch ex As Exception
            End Try
        End If

        If Not WebSupport.ReadSession("DisableToolbar") Is Nothing Then
            If CBool(WebSupport.ReadSession("DisableToolbar")) Then
                useToolbar = False
            End If
        End If

        ' The outer frameset places the navigation bar in the first column and the content in the
        ' second.
        strHTML += "<frameset cols=""" & width & ",*"">"
        strHTML += "<frame src=""navibar.aspx"" name=""__OSWEBCL_Navibar"" scrolling=""no"" />"

        If workspace.StartsWith("xxPLUGINxx=") Then
            strHTML += Plugin(workspace.Replace("xxPLUGINxx=", ""))
        Else

            ' The optional 33-pixel toolbar row wraps the workspace frames; the closing tag for it
            ' is written after the loop under the same condition.
            If useToolbar Then
                strHTML += "<frameset rows=""33,*"">"
                strHTML += "<frame src=""tablenavibar.aspx?activeTable=%%tableName%%"" name=""__OSWEBCL_TableNavibar"" scrolling=""no"">"
            End If
            ' Expects the fourth child of the root to hold the groups, and each group's first
            ' child to hold its workspaces. Exit For leaves only the inner loop, so every group
            ' with the matching name adds its own frameset.
            For Each sourceElement As XmlNode In doc.DocumentElement.ChildNodes(3).ChildNodes
                Dim nodeName As String = sourceElement.Name
                If sourceElement.Attributes("Name").Value = _activeWorkspaceGroup Then
                    For Each targetElement As XmlNode In sourceElement.ChildNodes(0).ChildNodes
                        Dim targetNode As String = targetElement.Name
                        If targetElement.Attributes("Name").Value = workspace Then
                            strHTML += CreateFrameSet(targetElement.FirstChild, workspace)
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
        If useToolbar Then
            strHTML += "</frameset>"
        End If
        strHTML += "</frameset>"
        Return strHTML
    End Function

    ''' <summary>
    ''' Column widths are the children's Width attributes joined by commas: "200" and "*" give
    ''' "200,*". A single column, or none, gives "*", and no wrapping frameset is emitted.
    ''' </summary>
    Private Function CreateFrameSet(ByVal node As XmlNode, ByVal workspace As String) As String
        Dim strHTML As String = String.Empty
        Dim columnCount As Integer = node.ChildNodes.Count
        Dim strColumCount As String = String.Empty
        If columnCount > 1 Then
            For i As Integer = 1 To columnCount
                strColumCount &= node.ChildNodes(i - 1).Attributes("Width").Value
                strColumCount &= ","
            Next
            strColumCount = strColumCount.Substring(0, strColumCount.Length - 1)
        Else
            strColumCount = "*"
        End If

        If strColumCount.Trim <> "*" Then
            strHTML += "<frameset cols=""" & strColumCount & """>" & vbCrLf
        End If
        For Each sourceElement As XmlNode In node.ChildNodes
            Dim creationString As String = String.Empty
            Dim nodeName As String = sourceElement.Name
            ' The rows of a column are the children of its first child. More than one row gets a
            ' rows frameset; otherwise the single cell is rendered directly.
            Dim rowCount As Integer = sourceElement.ChildNodes(0).ChildNodes.Count
            Dim columnWidth As String = sourceElement.Attributes("Width").Value
            _counter += 1
            If rowCount > 1 Then
                Dim strRowCount As String = String.Empty
                For i As Integer = 1 To rowCount
                    If sourceElement.ChildNodes(0).ChildNodes(i - 1).Attributes("Height") IsNot Nothing Then
                        Dim height As String = sourceElement.ChildNodes(0).ChildNodes(i - 1).Attributes("Height").Value
                        ' "100%" becomes "*". With DisableTableHeader set, a pixel height shrinks
                        ' by 17, so "300px" becomes "283px"; a row without a Height attribute gets
                        ' "*".
                        If height = "100%" Then
                            height = "*"
                        End If
                        If height.Contains("px") AndAlso Session("DisableTableHeader") IsNot Nothing AndAlso CBool(Session("DisableTableHeader")) Then
                            Dim pxHeight As Integer = CInt(CDbl(height.Replace("px", "")) - 17)
                            height = pxHeight.ToString() & "px"
                        End If
                        strRowCount &= height
                    Else
                        strRowCount &= "*"
                    End If

                    strRowCount &= ","
                Next
                ' Removes the trailing comma that the loop leaves after the last height.
                strRowCount = strRowCount.Substring(0, strRowCount.Length - 1)
                strHTML += "<frameset rows=""" & strRowCount & """>" & vbCrLf

                For Each targetElement As XmlNode In sourceElement.ChildNodes(0).ChildNodes
                    strHTML += CreateFrame(targetElement, workspace, columnWidth)
                Next
                strHTML += "</frameset>" & vbCrLf
            Else
                ' When a column has no rows, FirstChild.FirstChild is Nothing, and CreateFrame
                ' returns an empty string for it.
                strHTML += CreateFrame(sourceElement.FirstChild.FirstChild, workspace, columnWidth)
            End If
        Next
        If strColumCount.Trim <> "*" Then
            strHTML += "</frameset>" & vbCrLf
        End If
        Return strHTML
    End Function

    ''' <summary>
    ''' A WorkSpaceColumnFrame becomes a frame named after its table, loading generateFramePage.aspx
    ''' with its layout and the workspace. Any other node is treated as a nested layout and passed
    ''' back to CreateFrameSet.
    ''' </summary>
    Private Function CreateFrame(ByVal node As XmlNode, ByVal workspace As String, ByVal width As String) As String
        If node Is Nothing Then Return String.Empty
        Dim frame As String = String.Empty
        Dim nodeName As String = node.Name
        Select Case nodeName
            Case "WorkSpaceColumnFrame"
                Dim targetLayout As String = node.Attributes("TableLayout").Value
                Dim targetTable As String = node.Attributes("Table").Value
                ' Frames are visited in document order, so the first column frame of the workspace
                ' is the one marked active and named in the toolbar URL.
                If (_isFirstFrame) Then
                    _firstFrameName = targetTable
                    _isFirstFrame = False
                    frame &= "<frame scrolling=""no"" name=""" & targetTable & """ src=""generateFramePage.aspx?active=true&layout=" & targetLayout & "&view=FormControls&Workspace=" & workspace & """ />" & vbCrLf
                Else
                    frame &= "<frame scrolling=""no"" name=""" & targetTable & """ src=""generateFramePage.aspx?layout=" & targetLayout & "&view=FormControls&Workspace=" & workspace & """ />" & vbCrLf
                End If
            Case Else
                frame &= CreateFrameSet(node, workspace)
        End Select
        Return frame
    End Function

    ''' <summary>
    ''' Writes a navigation bar beside an empty main frame and ends the response, with no doctype or
    ''' html wrapper.
    ''' </summary>
    Private Sub Welcome( _
        ByVal strWidth As String, _
        ByVal strLayout As String)
        Dim str As String = ""
        str = str & "<frameset cols=""" & strWidth & " ,*"">"
        str = str & "<frame scrolling=""no"" name=""__OSWEBCL_Navibar"" src=""navibar.aspx"">"
        str = str & "<frame name=""WebClient_Main"" src="""">"

        str = str & "</frameset>"
        Response.Write(str)
        Response.End()
    End Sub

    Private Function ClosePage() As String
        Return "</html>" + vbCrLf
    End Function

    ''' <summary>
    ''' Uses the HTML 4.01 Frameset doctype; the framesets built later take the place of a body, and
    ''' ClosePage closes the html element.
    ''' </summary>
    Private Function InitPage() As String
        Dim strHTML As String = String.Empty
        strHTML &= "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.01 Frameset//EN"">" + vbCrLf
        strHTML &= "<html>" + vbCrLf
        strHTML &= vbTab & "<head>" + vbCrLf
        strHTML &= vbTab & vbTab & "<title>braraVio Web</title>" + vbCrLf
        strHTML &= vbTab & vbTab & "<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=iso-8859-1"">" + vbCrLf
        strHTML &= vbTab & "</head>" + vbCrLf
        Return strHTML
    End Function
End Class
End Namespace
