' Converts layout and configuration XML into web-side objects, and collects the names of related
' database tables. CreateFormControlFromXmlNode copies a control element's attributes onto a
' FormControl. GetTableLayout checks a layout path and then CreateTableLayout reads that file's
' root attributes. Three workspace lookups load a configuration file and walk it by position: the
' document element's fourth child lists workspace groups, each group's first child lists
' workspaces, and each workspace's first child holds columns whose frames carry TableLayout
' attributes. GetDataStructure finds a frame by table through XPath and climbs to its workspace
' and group, and the property helpers parse semicolon-separated key=value strings.
Imports System.Xml
Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.Web.HttpContext
Imports System.Drawing

Namespace braraVio.Web
Public Class DataSupport
  ''' <summary>
  ''' One logger is shared by all calls; errors are written only when the error level is enabled.
  ''' </summary>
  Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DataSupport))
  ''' <summary>
  ''' Every attribute is optional, and a missing one leaves that property untouched. CBool, CInt and
  ''' Unit.Parse throw on malformed text, and nothing here catches that, so one bad attribute aborts
  ''' the whole control.
  ''' </summary>
  Public Shared Function CreateFormControlFromXmlNode(ByVal node As XmlNode) As FormControl
    ' <FormControl So="Forms" P1="" P2="" P3="" P4="" P5="" P6=""  Name="ADDRESS-1" ProgId="" Font="Times New Roman,8,8404992,0,0,0" 
    '   FontPrq="" HotKey="" ToolTip="" MaxLength="0" ImageList="" Icon="" Height="2835" Width="6900" Left="0" Top="0" 
    '   Flat="False" Align="" PassWord="" ParserRequest="" MacroPath="" MacroName="" Text="_BSname-1" TabIndex="1" 
    '   Type="8" Field="BSNAME" V-Index="0" Decimals="2" Tag="CLE=;DEF=;OPT=" DefaultFont="False">
    Dim result As New FormControl
    With result
      If Not node.Attributes("IsShortcut") Is Nothing Then
        ' CBool takes "True" or "False" in any case, and numeric text such as "0" or "1"; any
        ' other text throws InvalidCastException.
        .Shortcut = CBool(node.Attributes("IsShortcut").Value)
      End If
      If Not node.Attributes("LookupValues") Is Nothing Then
        .LookupValues = node.Attributes("LookupValues").Value
      End If

      If Not node.Attributes("ProgId") Is Nothing Then
        .ProgId = node.Attributes("ProgId").Value
      End If
      If Not node.Attributes("Name") Is Nothing Then
        .Name = node.Attributes("Name").Value
      End If
      If Not node.Attributes("FontPrq") Is Nothing Then
        .FontParserRequest = node.Attributes("FontPrq").Value
      End If
      If Not node.Attributes("ViewStateParserRequest") Is Nothing Then
        .ViewstateParserRequest = node.Attributes("ViewStateParserRequest").Value
      End If
      If Not node.Attributes("IsDynamicArray") Is Nothing Then
        .IsDynamicArray = CBool(node.Attributes("IsDynamicArray").Value)
      End If

      If Not node.Attributes("CustomOptions") Is Nothing Then
        ' The string is split at the first "=" of each piece, so "Width=10;;Mode=a=b" adds
        ' Width→"10" and Mode→"a=b".
        For Each tmp In node.Attributes("CustomOptions").Value.Split(";"c)
          Dim key As String
          Dim value As String
          ' Empty pieces, such as the one after a trailing ";", and pieces with no "=" are skipped
          ' instead of failing.
          If Not String.IsNullOrEmpty(tmp) AndAlso tmp.Contains("=") Then
            key = tmp.Substring(0, tmp.IndexOf("="))
            value = tmp.Substring(tmp.IndexOf("=") + 1)
            .Properties.Add(key, value)
          End If
        Next
      End If

      If Not node.Attributes("ToolTip") Is Nothing Then
        .TooltipPrq = node.Attributes("ToolTip").Value
      End If

      If Not node.Attributes("MaxLength") Is Nothing Then
        .MaxLength = CInt(node.Attributes("MaxLength").Value)
      End If

      If Not node.Attributes("ImageList") Is Nothing Then
        .ImageList = node.Attributes("ImageList").Value
      End If

      If Not node.Attributes("Icon") Is Nothing Then
        .Icon = node.Attributes("Icon").Value
      End If

      If Not node.Attributes("Height") Is Nothing Then
        ' A bare number parses as pixels, so the sample Height="2835" becomes a Unit of 2835px.
        .Height = System.Web.UI.WebControls.Unit.Parse(node.Attributes("Height").Value)
      End If

      If Not node.Attributes("Width") Is Nothing Then
        .Width = System.Web.UI.WebControls.Unit.Parse(node.Attributes("Width").Value)
      End If

      If Not node.Attributes("Left") Is Nothing Then
        .Left = System.Web.UI.WebControls.Unit.Parse(node.Attributes("Left").Value)
      End If

      If Not node.Attributes("Top") Is Nothing Then
        .Top = System.Web.UI.WebControls.Unit.Parse(node.Attributes("Top").Value)
      End If

      If Not node.Attributes("Flat") Is Nothing Then
        .Flat = CBool(node.Attributes("Flat").Value)
      End If

      If Not node.Attributes("Align") Is Nothing Then
        .Align = node.Attributes("Align").Value
      End If


      If Not node.Attributes("ParserRequest") Is Nothing Then
        .ParserRequest = node.Attributes("ParserRequest").Value
      End If

      If Not node.Attributes("MacroName") Is Nothing Then
        .MacroName = node.Attributes("MacroName").Value
      End If

      If Not node.Attributes("Text") Is Nothing Then
        .Text = node.Attributes("Text").Value
      End If

      If Not node.Attributes("Type") Is Nothing Then
        .Type = node.Attributes("Type").Value
      End If

      If Not node.Attributes("Field") Is Nothing Then
        .Field = node.Attributes("Field").Value
      End If

      If Not node.Attributes("Decimals") Is Nothing Then
        .Decimals = CInt(node.Attributes("Decimals").Value)
      End If

      If Not node.Attributes("WordWrap") Is Nothing Then
        .WordWrap = CBool(node.Attributes("WordWrap").Value)
      End If

      Dim defaultFont = node.Attributes("DefaultFont")

      ' The explicit font is read only when the attribute is exactly "False", compared
      ' case-sensitively. "false", "True" or a missing attribute leave DefaultFont and Font as
      ' they were.
      If Not defaultFont Is Nothing AndAlso defaultFont.Value = "False" Then
        .DefaultFont = False
        ' The font settings come from the attributes of the node's first child, and unrecognized
        ' attribute names are ignored. A node with no child at this point makes ChildNodes(0)
        ' Nothing, and the loop throws.
        For Each attr As XmlAttribute In node.ChildNodes(0).Attributes
          Select Case attr.Name
            Case "FaceName"
              .Font.Name = attr.Value

            Case "Bold"
              .Font.Bold = CBool(attr.Value)

            Case "Color"
              ' The value is a Win32 colour integer in BBGGRR order, turned into an HTML string.
              ' For example "255" gives pure red, written as "#FF0000".
              .Font.Color = System.Drawing.ColorTranslator.ToHtml(ColorTranslator.FromWin32(CInt(attr.Value)))

            Case "Italic"
              .Font.Italic = CBool(attr.Value)

            Case "Size"
              ' A point unit is appended, so Size="8" is parsed as "8pt".
              .Font.Size = System.Web.UI.WebControls.Unit.Parse(attr.Value & "pt")

            Case "Underline"
              .Font.Underline = CBool(attr.Value)
          End Select
        Next
      End If

    End With
    Return result
  End Function

  ''' <summary>
  ''' Returns the value of the first database property whose trimmed name matches the given name,
  ''' ignoring case. It returns String.Empty when there is no match.
  ''' </summary>
  Public Shared Function GetDatabaseProperty(database As Interop.DbServer.Database, name As String) As Object
    Dim result As Object = String.Empty
    Try
      For Each [property] As Interop.DbServer.Property In database.Properties
        If [property].Name.Trim().ToUpper = name.Trim().ToUpper Then
          result = [property].Value
          Exit For
        End If
      Next
    Catch ex As Exception
      If _logger.IsErrorEnabled Then
        _logger.Error(String.Format("Exception while getting database property => {0}", name), ex)
      End If
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Walks detail relations depth-first and adds each detail table's name before descending into
  ''' that table's own details. For example, Orders→Lines→Taxes yields [Lines, Taxes].
  ''' </summary>
  Public Shared Sub AddDetailTables(ByRef coll As List(Of String), relations As Interop.DbServer.RelatedRelations)
    Dim entryName As String
    Dim detailTable As Interop.DbServer.Table
    Try
      For Each relation As Interop.DbServer.Relation In relations
        detailTable = relation.DetailTable
        entryName = detailTable.Name
        ' The list also serves as the visited set. A table already present is neither added again
        ' nor descended into, so cyclic relations end.
        If Not coll.Contains(entryName) Then
          coll.Add(entryName)
          If detailTable.DetailRelations.Count > 0 Then
            AddDetailTables(coll, detailTable.DetailRelations)
          End If
        End If
      Next
    Catch ex As Exception
      ' An exception stops the walk, and the list keeps the names added before the failure.
      If _logger.IsErrorEnabled Then
        _logger.Error("Exception while loading detail tables", ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same walk as AddDetailTables, but it follows master relations upward instead of detail
  ''' relations downward.
  ''' </summary>
  Public Shared Sub AddMasterTables(ByRef coll As List(Of String), relations As Interop.DbServer.RelatedRelations)
    Dim entryName As String
    Dim masterTable As Interop.DbServer.Table
    Try
      For Each relation As Interop.DbServer.Relation In relations
        masterTable = relation.MasterTable
        entryName = masterTable.Name
        If Not coll.Contains(entryName) Then
          coll.Add(entryName)
          If masterTable.MasterRelations.Count > 0 Then
            AddMasterTables(coll, masterTable.MasterRelations)
          End If
        End If
      Next
    Catch ex As Exception
      If _logger.IsErrorEnabled Then
        _logger.Error("Exception while loading detail tables", ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when a key matches the name (trimmed, ignoring case) and its value converts
  ''' to True. With "Visible=True;ReadOnly=0", "visible" gives True and "ReadOnly" gives False.
  ''' </summary>
  Public Shared Function IsPropertySet(properties As String, name As String) As Boolean
    Dim result = False
    Dim key As String
    Dim value As String
    Try
      For Each tmp In properties.Split(";"c)
        If Not String.IsNullOrEmpty(tmp) AndAlso tmp.Contains("=") Then
          key = tmp.Substring(0, tmp.IndexOf("="))
          value = tmp.Substring(tmp.IndexOf("=") + 1)
          ' Because of AndAlso, CBool runs only for matching keys. A matching False does not end
          ' the loop, so a later duplicate set to True still wins. A matching value that is not
          ' boolean throws, and the function returns False.
          If key.Trim().ToUpper() = name.Trim().ToUpper() AndAlso CBool(value) Then
            result = True
            Exit For
          End If
        End If
      Next
    Catch ex As Exception
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Returns the untrimmed value of the first key that matches (trimmed, ignoring case), or
  ''' String.Empty. Input of Nothing also ends in String.Empty, because the exception from Split is
  ''' swallowed.
  ''' </summary>
  Public Shared Function GetPropertyValue(properties As String, name As String) As String
    Dim result = String.Empty
    Dim key As String
    Dim value As String
    Try
      For Each tmp In properties.Split(";"c)
        If Not String.IsNullOrEmpty(tmp) AndAlso tmp.Contains("=") Then
          key = tmp.Substring(0, tmp.IndexOf("="))
          value = tmp.Substring(tmp.IndexOf("=") + 1)
          If key.Trim().ToUpper() = name.Trim().ToUpper() Then
            result = value
            Exit For
          End If
        End If
      Next
    Catch ex As Exception
    End Try
    Return result
  End Function

  ''' <summary>
  ''' This is an instance method, unlike the Shared helpers, so it needs a DataSupport object. An
  ''' empty or Nothing path throws NullReferenceException, a missing file throws
  ''' FileNotFoundException, and parse errors from CreateTableLayout propagate.
  ''' </summary>
  Public Function GetTableLayout(ByVal layoutFile As String) As TableLayout
    If String.IsNullOrEmpty(layoutFile) Then
      Throw New NullReferenceException("layoutFile is empty")
    End If
    If Not IO.File.Exists(layoutFile) Then
      Throw New IO.FileNotFoundException(String.Format("layoutFile not found => {0}", layoutFile))
    End If
    Return CreateTableLayout(layoutFile)
  End Function

  Private Sub MoveXML(ByVal xmlNI As XPathNodeIterator)
    While xmlNI.MoveNext
      If xmlNI.Current.HasChildren() Then

      End If
    End While
  End Sub

  ''' <summary>
  ''' Loads the configuration file whose path is held in the session and returns the first non-empty
  ''' result of SearchColumnNode over the workspaces that have children. Nothing is caught, so a
  ''' missing file or a shorter document throws.
  ''' </summary>
  Public Shared Function GetWorkspaceNameForLayoutName(ByVal layoutName As String) As String
    Dim pResult As String
    Dim pXmlDoc = WebSupport.LoadXmlDocumentFromFile(CStr(WebSupport.ReadSession("__OSWEBCL_Config")))

    ' ChildNodes(3) relies on workspace groups being the document element's fourth child node,
    ' counting comments and whitespace nodes too.
    For Each wsgNode As XmlNode In pXmlDoc.DocumentElement.ChildNodes(3).ChildNodes
      If wsgNode.HasChildNodes Then
        For Each wsNode As XmlNode In wsgNode.ChildNodes(0).ChildNodes
          If wsNode.HasChildNodes Then
            pResult = SearchColumnNode(layoutName, wsNode, wsNode.ChildNodes(0).ChildNodes)
            If Not String.IsNullOrEmpty(pResult) Then
              Return pResult
            End If
          End If
        Next
      End If
    Next
    Return String.Empty
  End Function

  ''' <summary>
  ''' Returns the Name of the first group that lists a workspace with exactly this name, compared
  ''' case-sensitively. Any error, such as a workspace without a Name attribute, ends the search
  ''' with String.Empty.
  ''' </summary>
  Public Shared Function GetWorkspaceGroupForWorkspace(ByVal workspaceName As String) As String
    Try
      Dim pXmlDoc = WebSupport.LoadXmlDocumentFromFile(CStr(WebSupport.ReadSession("__OSWEBCL_Config")))
      For Each wsgNode As XmlNode In pXmlDoc.DocumentElement.ChildNodes(3).ChildNodes
        If wsgNode.HasChildNodes Then
          For Each workspaceNode As XmlNode In wsgNode.ChildNodes(0).ChildNodes
            If workspaceName = workspaceNode.Attributes("Name").Value Then
              Return wsgNode.Attributes("Name").Value
            End If
          Next
        End If
      Next
    Catch ex As Exception
    End Try
    Return String.Empty
  End Function

  ''' <summary>
  ''' Climbs one parent at a time until it reaches an element named WorkSpace, then returns that
  ''' element's Name attribute, or an empty string if it has none.
  ''' </summary>
  Private Shared Function StepUpWrk(ByVal ni As XPathNodeIterator) As String
    If ni.Current.Name = "WorkSpace" Then
      Return ni.Current.GetAttribute("Name", "")
    Else
      ' ".." selects the parent, and MoveNext places the new iterator on it before the recursive
      ' call.
      Dim ch As XPathNodeIterator = ni.Current.Select("..")
      ch.MoveNext()
      Return StepUpWrk(ch)
    End If
  End Function

  ''' <summary>
  ''' Same upward climb as StepUpWrk, but it stops at the nearest WorkSpaceGroup element.
  ''' </summary>
  Private Shared Function StepUpWrkGrp(ByVal ni As XPathNodeIterator) As String
    If ni.Current.Name = "WorkSpaceGroup" Then
      Return ni.Current.GetAttribute("Name", "")
    Else
      Dim ch As XPathNodeIterator = ni.Current.Select("..")
      ch.MoveNext()
      Return StepUpWrkGrp(ch)
    End If
  End Function

  ''' <summary>
  ''' Finds the WorkSpaceColumnFrame whose Table attribute equals tableName, and reports its
  ''' TableLayout together with the names of its enclosing workspace and workspace group.
  ''' </summary>
  Public Shared Function GetDataStructure(ByVal tableName As String, ByVal configFile As String) As DataStructure
    Dim result As New DataStructure
    Dim fl As String = configFile
    Dim doc As XPath.XPathDocument
    ' DTDs in the file are parsed, but with no resolver no external resource is fetched.
    Dim readerSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse, .XmlResolver = Nothing}
    Using reader = XmlReader.Create(fl, readerSettings)
      doc = New XPath.XPathDocument(reader)
    End Using
    Dim nv As XPath.XPathNavigator = doc.CreateNavigator

    Dim ni As XPath.XPathNodeIterator = nv.Select("//WorkSpaceColumnFrames/WorkSpaceColumnFrame[@Table=""" & tableName & """]")
    ' Only the first matching frame is used. With no match, the returned structure keeps every
    ' field as Nothing.
    If ni.MoveNext Then
      Dim TableLayout As String = ni.Current.GetAttribute("TableLayout", "")
      Dim Workspace As String = String.Empty
      ' Each climb has its own Try, so a missing group still leaves the workspace name found, and
      ' the reverse.
      Try
        Dim ch As XPath.XPathNodeIterator = ni.Current.Select("..")
        ch.MoveNext()
        Workspace = StepUpWrk(ch)
      Catch ex As Exception
      End Try
      Dim WorkspaceGroup As String = String.Empty
      Try
        Dim ch As XPath.XPathNodeIterator = ni.Current.Select("..")
        ch.MoveNext()
        WorkspaceGroup = StepUpWrkGrp(ch)
      Catch ex As Exception
      End Try
      result.Table = tableName
      result.Workspace = Workspace
      result.WorkspaceGroup = WorkspaceGroup
      result.TableLayout = TableLayout
    End If
    Return result
  End Function

  ''' <summary>
  ''' Get tablelayouts of workspace
  ''' </summary>
  Public Shared Function GetTableLayoutsForWorkspace(ByVal workspace As String, ByVal configFile As String) As String
    ' Loads configFile directly instead of the session's configuration. For the first workspace
    ' with an exactly matching name and at least one layout, it returns all of that workspace's
    ' layouts as "##L1####L2##"; otherwise it returns String.Empty.
    Dim pLayout As String
    Dim pResult As String = String.Empty
    Dim pXmlDoc = New XmlDocument()
    pXmlDoc.XmlResolver = Nothing
    pXmlDoc.Load(configFile)
    For Each wsgNode As XmlNode In pXmlDoc.DocumentElement.ChildNodes(3).ChildNodes
      If wsgNode.HasChildNodes Then
        For Each wsNode As XmlNode In wsgNode.ChildNodes(0).ChildNodes
          If wsNode.Attributes("Name").Value = workspace Then
            If wsNode.HasChildNodes Then
              pLayout = SearchColumnNode(workspace, wsNode, wsNode.ChildNodes(0).ChildNodes)
              If Not String.IsNullOrEmpty(pLayout) Then
                Return pLayout
              End If
            End If
          End If
        Next
      End If
    Next
    Return String.Empty
  End Function

  ''' <summary>
  ''' Concatenates the frame results of each column that has children. When a column's first child
  ''' itself has children, those grandchildren are treated as the frames; otherwise the column's
  ''' direct children are.
  ''' </summary>
  Private Shared Function SearchColumnNode(layoutName As String, subnode As XmlNode, nodes As XmlNodeList) As String
    Dim result = String.Empty
    For Each columnNode As XmlNode In nodes
      If columnNode.HasChildNodes Then
        If columnNode.ChildNodes(0).ChildNodes.Count() > 0 Then
          result &= SearchFrameNode(layoutName, subnode, columnNode.ChildNodes(0).ChildNodes)
        Else
          result &= SearchFrameNode(layoutName, subnode, columnNode.ChildNodes)
        End If
      End If
    Next
    Return result
  End Function


  ''' <summary>
  ''' Appends each frame's TableLayout wrapped in "##", so two frames with layouts A and B give
  ''' "##A####B##". Nested column sets are searched recursively and their results are appended in
  ''' document order.
  ''' </summary>
  Private Shared Function SearchFrameNode(layoutname As String, subnode As XmlNode, nodes As XmlNodeList) As String
    Dim result = String.Empty
    For Each FrameNode As XmlNode In nodes
      ' This is a text search of the frame's whole markup, so "WorkSpaceColumns" anywhere inside
      ' it, even in a deeper descendant or in an attribute value, sends the frame down the
      ' recursive branch.
      If FrameNode.OuterXml.ToString().Contains("WorkSpaceColumns") Then
        result &= SearchColumnNode(layoutname, subnode, FrameNode.ChildNodes(0).ChildNodes)
      Else
        ' A plain frame must have a TableLayout attribute; without one, Attributes("TableLayout")
        ' is Nothing and the call throws.
        result = result & "##" & FrameNode.Attributes("TableLayout").Value & "##"
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Populate object TableLayout
  ''' </summary>
  Private Function CreateTableLayout(ByVal layoutFile As String) As TableLayout
    Dim result As New TableLayout
    Dim xmlDoc As New XmlDocument
    xmlDoc.XmlResolver = Nothing
    xmlDoc.Load(layoutFile)
    With result
      .Name = xmlDoc.DocumentElement.Attributes("TableLayout").Value
      .TableName = xmlDoc.DocumentElement.Attributes("TableName").Value
      .TableTitle = xmlDoc.DocumentElement.Attributes("TableTitle").Value
      .FormDefaultHeight = xmlDoc.DocumentElement.Attributes("FormDefaultHeight").Value
      If Not xmlDoc.DocumentElement.Attributes("Options") Is Nothing Then
        .Options = xmlDoc.DocumentElement.Attributes("Options").Value
      End If
    End With
    xmlDoc = Nothing
    Return result
  End Function

  ''' <summary>
  ''' This is a value type. A default instance has all four fields as Nothing, which is what
  ''' GetDataStructure returns when no frame matches.
  ''' </summary>
  Public Structure DataStructure
    Public Table As String
    Public TableLayout As String
    Public Workspace As String
    Public WorkspaceGroup As String
  End Structure
End Class
End Namespace
