' Builds the generated frame page from XML: a workspace configuration decides whether a layout
' applies, and the layout file supplies the table, title, form height and form controls. XMLtoHtml
' is the main path. It resolves _table, wires client-side onclick handlers through
' SetCurrentTable, and then shows either form controls or only the list, depending on the display
' mode and read permission. BuildTenantsMenu fills a tenant menu from the database's tenants and
' marks the ones the current table belongs to. CreateListColumnEntry turns _table's current record
' into one HTML-ready grid row. Session values such as DisableTableHeader, WorkspaceGroup,
' sRecordOid and the dt_ entries steer several of these steps.
Imports System.Xml
Imports braraVio.Interop.DbServer
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.IO
Imports Telerik.Web.UI
Imports System.Web
Imports System.Linq
Imports System.Linq.Expressions

Imports braraVio.Web.WebSupport
Imports log4net

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

    #Region "TranscendProperties"


    ''' <summary>
    ''' The title panel is hidden only when the session flag is present and converts to True. A
    ''' missing flag leaves the header unchanged, and a value CBool cannot convert throws.
    ''' </summary>
    Private Sub CheckTableHeader()
        If ReadSession("DisableTableHeader") IsNot Nothing AndAlso CBool(ReadSession("DisableTableHeader")) = True Then
            _showTableHeader = False
            Me.pnlPageTitle.Visible = False
        End If

    End Sub

    Private Sub CheckToolbars()

        If ReadSession("DisableToolbar") IsNot Nothing Then
            If CBool(ReadSession("DisableToolbar")) Then
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one entry to menuTenants for each tenant the current user may see, after the fixed
    ''' entries the menu already holds. Any exception is swallowed, so a failure can leave the menu
    ''' partly built without notice.
    ''' </summary>
    Private Sub BuildTenantsMenu()

        Try


            'Dieser Menübaum wird gebraucht um die eigentlichen User-Gruppen der hier angemeldeten Mandanten-Datenbank zu erstellen.
            'Die Menüeinträge verweisen auf die Stamm-Datenbank.
            'Sie dienen zum Permissions-Management automatische Aufnahme in die nicht selber verwalteten 
            'User- UND Group-Records der ausgewählten Mandantendatenbank.


            If _database.Tenants.Count = 1 Then
                ' With a single tenant the button is hidden, but the menu entries below are still
                ' built.
                btnImgTenant.Visible = False
            End If

            ' On a postback the menu still holds the tenant entries added on the previous request.
            ' Removing everything from index 4 on keeps the first four fixed items, one of them
            ' valued NewTenants, and prevents tenant entries from appearing twice.
            If Page.IsPostBack Then

                While menuTenants.Items.Count > 4
                    menuTenants.Items.RemoveAt(4)
                End While

            End If

            If (_database.Tenants.Count >= 1) Then

                ' The NewTenants icon shows whether the table includes new tenants. The
                ' transparent image keeps the item aligned with the others. If FindItemByValue
                ' finds nothing, the resulting exception is swallowed by the catch below.
                If _table.Tenants.IncludeNew Then
                    menuTenants.FindItemByValue("NewTenants").ImageUrl = "Library/Images/braraVio/newTenants.png"
                Else
                    menuTenants.FindItemByValue("NewTenants").ImageUrl = "Library/Images/braraVio/trans16.png"
                End If

                Dim ltems As Tenants
                ltems = _database.Tenants

                'Mandantenmenüeinträge aufbauen:
                Dim tmnuItem As RadMenuItem
                'alle Mandanten durchgehen
                For Each obj As Tenant In ltems

                    'ist unsichtbar, wenn das Permission Item vorhanden ist, 
                    'in dem ein Zugriff auf die Tenants geregelt wird, der Benutzer 
                    'aber nicht in diesem vorkommt.
                    If obj.Permission Is Nothing OrElse (Not obj.Permission Is Nothing AndAlso obj.Permission.IsPermitted(_database.Users.CurrentUser)) Then
                        tmnuItem = New RadMenuItem(obj.DisplayName)
                        'Dieser Index wird für die Anbindung gebraucht
                        tmnuItem.Value = obj.Name

                        menuTenants.Items.Add(tmnuItem)

                        'per Icon markieren, ob die aktuelle Tabelle
                        'diesem Mandanten zugeordnet ist:
                        If _table.Tenants.IsMember(obj) Then
                            tmnuItem.ImageUrl = "Library/Images/braraVio/Mandanten16.png"
                        Else
                            'das neutrale Bild anzeigen, damit alle Einträge 
                            'auf gleicher Einrtittsebene stehen:
                            tmnuItem.ImageUrl = "Library/Images/braraVio/trans16.png"
                        End If


                    End If
                Next

            Else
                'keine Mandaten, dann abschalten
                btnImgTenant.Visible = False
            End If
        Catch ex As Exception
            'ignore this silently!
        End Try

    End Sub

    ''' <summary>
    ''' Adds a client-side onclick that calls the page script's SetCurrentTable with the current
    ''' table name. obj is late bound, so every control passed must expose an Attributes collection
    ''' with Add. Nothing is added while _table is Nothing.
    ''' </summary>
    Private Sub SetCurrentTable(ByVal obj As Object)
        If _table Is Nothing Then
            Return
        End If


        obj.Attributes.Add("onclick", "SetCurrentTable('" & _table.Name & "');")


    End Sub

    ''' <summary>
    ''' Checks both files, confirms in the configuration that strWorkspace exists under the
    ''' session's WorkspaceGroup, then loads the layout and sets up the title, heights, _table and
    ''' panels. In generic mode both documents come from disk. Otherwise the configuration comes
    ''' from Resources.Static2.Config and the layout from the Static2 global resource. An
    ''' ApplicationException, raised here for a missing file, is shown to the user; any other
    ''' exception, such as a missing XML attribute, is only logged.
    ''' </summary>
    Private Sub XMLtoHtml(ByVal strFullLayoutFile As String, ByVal strDisplay As String, ByVal stFullConfigFile As String, ByVal strWorkspace As String)


        Try

            Dim xmlConfig2 As XmlDocument

            Dim iHeight As Integer = 0
            Dim iTopHeight As Integer = 0

            Dim fiFile As New FileInfo(strFullLayoutFile)
            Dim bFound As Boolean = False


            ' The layout file must exist on disk only in generic mode, while the configuration
            ' file is checked in both modes.
            If _isGeneric = True And (Not File.Exists(strFullLayoutFile)) Then
                Throw New ApplicationException(String.Format(Resources.ErrorString.LayoutConfigurationFileNotFound, fiFile.Name))
            End If

            If (Not File.Exists(stFullConfigFile)) Then
                Throw New ApplicationException(Resources.ErrorString.ConfigXmlNotFound)
            End If

            If _isGeneric = True Then
                xmlConfig2 = LoadXmlDocumentFromFile(stFullConfigFile)
            Else
                xmlConfig2 = New XmlDocument
                xmlConfig2.LoadXml(Resources.Static2.Config)
            End If

            ' The lookup is purely positional: workspace groups sit under the root's fourth child
            ' node, and workspaces sit under each group's first child. Reordering the
            ' configuration, or adding comment nodes, which count as child nodes, changes what is
            ' matched. Only the first group whose Name equals the session value is searched. If no
            ' workspace matches, bFound stays False and nothing below runs.
            For Each xmlNode1 As XmlNode In xmlConfig2.DocumentElement.ChildNodes(3).ChildNodes
                If xmlNode1.Attributes("Name").Value = ReadSession("WorkspaceGroup") Then
                    For Each xmlNode2 As XmlNode In xmlNode1.ChildNodes(0).ChildNodes
                        If xmlNode2.Attributes("Name").Value = strWorkspace Then
                            iHeight += xmlNode2.ChildNodes(0).ChildNodes.Count - 1
                            If xmlNode2.ChildNodes(0).ChildNodes(0).ChildNodes(0).ChildNodes.Count > 1 Then
                                iHeight += xmlNode2.ChildNodes(0).ChildNodes(0).ChildNodes(0).ChildNodes.Count - 1
                            End If
                            bFound = True
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next

            xmlConfig2 = Nothing

            If bFound = True Then

                Dim xmlLayout As XmlDocument

                If _isGeneric = True Then
                    xmlLayout = LoadXmlDocumentFromFile(strFullLayoutFile)
                Else
                    xmlLayout = New XmlDocument
                    ' The resource key is the file name without its extension; for example, a
                    ' layout "Orders.xml" is looked up as "Orders".
                    xmlLayout.LoadXml(CStr(GetGlobalResourceObject("Static2", fiFile.Name.Replace(fiFile.Extension, String.Empty))))
                End If

                ' Both attributes must exist on the layout root. A missing one raises
                ' NullReferenceException, which reaches the generic catch and is only logged.
                Dim stTableTitle As String = xmlLayout.DocumentElement.Attributes("TableTitle").Value
                Dim stTableTitlePrq As String = xmlLayout.DocumentElement.Attributes("TableTitlePrq").Value

                'das Label über der Tabelle bestückbar machen
                If pnlPageTitle.Visible = True Then

                    'prüfen, ob es einen Parserausdruck gibt, der den Titel erzeugt
                    If Not String.IsNullOrEmpty(stTableTitlePrq) Then

                        'das kommt über den Parser
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Using Table.TitlePrq => {0}", stTableTitlePrq)
                        ' The parser result is HTML-encoded like the constant title, so any markup
                        ' it contains is shown as text.
                        lblPageTitle.Text = HttpUtility.HtmlEncode(_database.Parser.CreateRequest(stTableTitlePrq).Evaluate())
                    Else
                        'das kommt über den als Konstante festgelgten Titel
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Using Table.Title => {0}", stTableTitle)
                        lblPageTitle.Text = HttpUtility.HtmlEncode(stTableTitle)
                    End If
                End If

                Dim strTableName As String = xmlLayout.DocumentElement.Attributes("TableName").Value
                Dim strTableLayout As String = xmlLayout.DocumentElement.Attributes("TableLayout").Value.ToString

                ' The same TableLayout value also keys the session entry "dt_" & layout that is
                ' checked further down.
                _currentLayout = strTableLayout

                Dim strFormDefaultHeight As String = xmlLayout.DocumentElement.Attributes("FormDefaultHeight").Value.ToString

                ' In flip mode a fixed pixel height grows by 35; for example, "400" becomes "435".
                ' Percentage values such as "60%" are left alone. The Integer sum is implicitly
                ' converted back to a String.
                If Not strFormDefaultHeight.Contains("%") AndAlso _isFlip Then strFormDefaultHeight = (CInt(strFormDefaultHeight) + 35)


                FormDefaultHeight.Value = strFormDefaultHeight

                ' Only on the first request with a non-empty "active" query value, the client is
                ' told to call SetCurrentTable with the layout's table name one second after the
                ' document is ready.
                If Not Page.IsPostBack AndAlso Not String.IsNullOrEmpty(Request.QueryString("active")) Then

                    ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "showMeActive", "$(document).ready(function () { setTimeout(""SetCurrentTable('" & strTableName & "')"",1000); });", True)

                End If

                ' A percentage height gives no pixel offset, so later positions start from zero.
                ' Otherwise the number is parsed; for example, "435" gives 435.
                If strFormDefaultHeight.IndexOf("%") > 0 Then
                    iTopHeight = 0
                Else
                    iTopHeight = Convert.ToInt32(strFormDefaultHeight)
                End If

                Me.radList.Style.Add("position", "absolute")
                If _isFlip = False Then

                    ' Outside flip mode the list is placed below the form height, plus 22 px when
                    ' the title is visible and 2 px when it is not. A form height of 435 therefore
                    ' gives a top of 457px or 437px.
                    If pnlPageTitle.Visible = True Then
                        Me.radList.Style.Add("top", (iTopHeight + 22) & "px")
                    Else
                        Me.radList.Style.Add("top", (iTopHeight + 2) & "px")
                    End If
                End If

                ' _table must be assigned before the SetCurrentTable calls below, because
                ' SetCurrentTable does nothing while _table is Nothing.
                _table = getTable(strTableName)
                _setTable = True

                SetCurrentTable(htmler)
                SetCurrentTable(pnlPageTitle)
                SetCurrentTable(pnlPage)
                SetCurrentTable(pnlList)
                SetCurrentTable(tdTitle)
                SetCurrentTable(lblPageTitle)
                SetCurrentTable(bodyElement)

                If _table.CanRead Then

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("User can read table => {0}", strTableName)
                    ' Reading records needs an active index. The default index is activated only
                    ' when none is set, so an index chosen earlier is kept.
                    If _table.Indexes.ActiveIndex Is Nothing Then
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Activating default index for table => {0}", strTableName)
                        _table.Indexes.ActivateDefault()
                    End If

                    If _logger.IsDebugEnabled Then _logger.DebugFormat("Displaymode => {0} / Layout => {1}", strDisplay, _activeLayout)
                    If strDisplay = "FormControls" Then
                        ' In flip mode the form is offset by the form height plus GetTopValue;
                        ' otherwise only GetTopValue is used.
                        If _isFlip Then
                            pnlPage.Style.Remove("top")
                            pnlPage.Style.Add("top", (iTopHeight + GetTopValue()) & "px")
                        Else
                            pnlPage.Style.Remove("top")
                            pnlPage.Style.Add("top", GetTopValue & "px")
                        End If

                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Creating form controls for layout => {0}", _activeLayout)
                        ' Each child of the layout root's first child node describes one control,
                        ' which is created inside pnlPage.
                        For Each xmlNode3 As XmlNode In xmlLayout.DocumentElement.ChildNodes(0)
                            CreateControlsForPage(xmlNode3, pnlPage)
                        Next

                        Dim label1 As New Label
                        label1.ID = "listColumnsLabel"
                        Dim sLayout As String = "generateFramePage.aspx?layout=" & _activeLayout & "&view=ListColumns&Workspace=" & _workspace

                        label1.Style.Add("position", "absolute")
                        If _isFlip = False Then
                            If _showForms Then
                                label1.Style.Add("top", (iTopHeight + GetTopValue()) & "px")
                            End If
                            label1.Style.Add("height", "100%")
                        Else
                            label1.Style.Add("height", iTopHeight.ToString & "px")
                        End If

                        label1.Style.Add("width", "100%")
                        ' With _showList the grid and list panel are shown. Without it the form
                        ' stretches to the full height.
                        If _showList Then

                            radList.Visible = True
                            pnlList.Visible = True


                            If Page.IsPostBack = False Then
                            End If

                        Else
                            pnlPage.Style.Remove("height")
                            pnlPage.Style.Add("height", "100%")
                        End If

                        pnlList.Visible = True

                        If _showForms = False Then
                            pnlPage.Visible = False
                        End If
                        'form ausfüllen(neu!), immer wenn es sie gibt, um die
                        'Steuerelemente je nach Layout zu bestücken:
                        If Not ReadSession("dt_" & strTableLayout) Is Nothing AndAlso Not ReadSession("sRecordOid") Is Nothing Then
                            ' When a result table for this layout and a record OID are both stored
                            ' in the session, the form controls are filled for that record.
                            FillControlsWithSearchSQL(CStr(ReadSession("sRecordOid")), strTableLayout)
                        End If

                    Else
                        ' Any display mode other than FormControls shows only the list: the form,
                        ' its placeholder and the title panel are hidden.
                        If _logger.IsDebugEnabled Then _logger.DebugFormat("Createing list columns for layout => {0}", _activeLayout)
                        radList.Visible = True
                        pnlList.Visible = True
                        plcHolder.Visible = False
                        pnlPageTitle.Visible = False
                        pnlPage.Visible = False
                    End If
                Else
                    ' Without read permission the panels keep their current visibility and only an
                    ' info message is logged.
                    If _logger.IsInfoEnabled Then _logger.InfoFormat("Keine Lese-Berechtigung auf Tabelle => {0}", strTableName)
                End If
            End If

        Catch ex As ApplicationException
            If _logger.IsErrorEnabled Then _logger.Error("Layout or configuration could not be loaded", ex)
            WebSupport.ShowError(ex.Message, Page, False, False)
        Catch ex As Exception
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one grid row from _table's current record. Column 0 holds a marked or unmarked icon,
    ''' and columns 1 to N hold one entry for each child of myNode, in order. A "KS" marker and the
    ''' record GUID follow, so dt needs at least N + 3 columns. Any exception is logged and the row
    ''' is not added.
    ''' </summary>
    Private Sub CreateListColumnEntry(ByVal dt As DataTable, ByVal table As braraVio.Interop.DbServer.Table, ByVal myNode As System.Xml.XmlNode)

        Try

            Dim dr As DataRow = dt.NewRow
            Dim i As Integer = 1

            Dim children As braraVio.Interop.DbServer.Table = _table


            dr = dt.NewRow()
            dr(0) = "<img border=""0"" src=""Library/Images/Common/trans.gif"" alt=""Nicht markiert"" />"

            If children.Marked = True Then
                dr(0) = "<img border=""0"" src=""Library/Images/Icons/marked_aktiv.png"" alt=""Markiert"" />"
            End If

            ' i is the output column. It starts at 1 because column 0 is the marker, and it
            ' advances once per layout node whichever branch ran.
            For Each xmlNode2 As XmlNode In myNode

                ' Every node must have both a Field and an ImageList attribute. A missing one
                ' throws and drops the whole row.
                Dim Field As String = xmlNode2.Attributes("Field").Value.ToString.Trim
                Dim listName As String = xmlNode2.Attributes("ImageList").Value.ToString.Trim
                Dim isFieldText As Boolean = False

                If Field.Trim.Length <> 0 Then
                    If children.Fields.Item(Field) IsNot Nothing Then
                        Try
                            ' Binary fields are not rendered. An error while reading or converting
                            ' a value turns only that cell into "&nbsp;".
                            If children.Fields.Item(Field).Type = OrgDbFieldTypesEnum.OrgDbFieldTypeBinary Then
                                dr(i) = "&nbsp;"
                            Else
                                If children.Fields.Item(Field).Type = OrgDbFieldTypesEnum.OrgDbFieldTypeDate Then
                                    Dim datum As Date = CDate(children.Fields.Item(Field).Value)
                                    ' This removes the date part "30.12.1899" and a midnight time,
                                    ' which matches only the culture format shown. For example,
                                    ' "30.12.1899 00:00:00" leaves " ", which the trim check below
                                    ' turns into "&nbsp;".
                                    dr(i) = datum.ToString.Replace("30.12.1899", "").Replace("00:00:00", "")
                                    ' isFieldText marks cells taken straight from field data, so
                                    ' they are HTML-encoded below unless an image list replaces
                                    ' them.
                                    isFieldText = True
                                Else
                                    dr(i) = children.Fields.Item(Field).Value.ToString
                                    isFieldText = True
                                End If
                            End If
                        Catch ex As Exception
                            dr(i) = "&nbsp;"
                        End Try
                    End If
                Else

                    ' A node without a Field evaluates its ParserRequest expression and stores the
                    ' result in the cell.
                    If Not String.IsNullOrEmpty(xmlNode2.Attributes("ParserRequest").Value) Then
                        Dim ParserRequest = xmlNode2.Attributes("ParserRequest").Value
                        Dim ParserResult As String = _database.Parser.CreateRequest(xmlNode2.Attributes("ParserRequest").Value).Evaluate()
                        dr(i) = ParserResult


                    Else
                        dr(i) = "&nbsp;"
                    End If

                End If

                ' With an image list, the cell value selects an image. The code first tries
                ' Templates/<part of _layoutPath after \Templates\>/ImageLists/<list>_<value>.png,
                ' then Library/Images/ImageList/<list>_<value>.png, and otherwise uses a
                ' transparent gif. The encoded value becomes the alt text. For example, list
                ' "Status" with value "3" looks for Status_3.png. _layoutPath must contain
                ' \Templates\, or layoutSplit(1) throws.
                If Not String.IsNullOrEmpty(listName) Then

                    Dim prefix As String = String.Empty
                    Dim layoutSplit As String() = Split(_layoutPath, "\Templates\")
                    prefix = "Templates/" & layoutSplit(1) & "/ImageLists/" & xmlNode2.Attributes("ImageList").Value & "_"
                    Dim myList As String = prefix & dr(i) & ".png"
                    Dim myImage As String = "Library/Images/ImageList/" & xmlNode2.Attributes("ImageList").Value & "_" & dr(i) & ".png"
                    If File.Exists(Server.MapPath(myList)) Then
                        dr(i) = "<img alt=""" & HttpUtility.HtmlEncode(dr(i)) & """ border=0 src=""" & myList & """>"
                    ElseIf File.Exists(Server.MapPath(myImage)) Then
                        dr(i) = "<img alt=""" & HttpUtility.HtmlEncode(dr(i)) & """ border=0 src=""" & myImage & """>"
                    Else
                        If _logger.IsWarnEnabled Then _logger.Warn(String.Format("File not found for imagelist: {0}", myList))
                        dr(i) = "<img alt=""" & HttpUtility.HtmlEncode(dr(i)) & """ border=""0"" src=""Library/Images/Common/trans.gif"">"
                    End If
                ElseIf isFieldText Then
                    dr(i) = HttpUtility.HtmlEncode(dr(i))
                End If

                Try
                    ' Empty or whitespace-only cells become "&nbsp;", such as the " " left by a
                    ' 30.12.1899 midnight date. A DBNull cell fails the string conversion and is
                    ' left as it is by the empty catch.
                    If String.IsNullOrEmpty(dr(i)) OrElse dr(i).ToString.Trim = "" Then
                        dr(i) = "&nbsp;"
                    End If
                Catch ex As Exception

                End Try


                i += 1

            Next

            ' Two columns follow the layout columns: the constant "KS" and the record OID
            ' formatted as a GUID string.
            dr(i) = "KS"
            i += 1

            ' RecordOid must be a value the Guid constructor accepts; otherwise the exception
            ' drops the row through the outer catch.
            dr(i) = New Guid(children.RecordOid).ToString

            dt.Rows.Add(dr)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while creating list column entry", ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
