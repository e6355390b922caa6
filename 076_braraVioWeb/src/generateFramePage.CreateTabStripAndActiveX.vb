' The partial page class turns layout XML and form input into page state. A radio list postback
' writes the chosen value into the bound table field, selects the matching lookup entry and raises
' page flags. Helpers read "Columns=" and "Rows=" counts from option strings. The tab builder
' makes a Telerik tab strip and its multipage from an XML node, calling CreateControlsForPage so
' each tab's controls land in its page view. The tab builder shares the running _controlCount with
' that code to keep generated IDs distinct.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports braraVio.Interop.DbServer
Imports System.Xml
Imports System.Web.Hosting
Imports System.Web.HttpContext
Imports System.Security.Principal
Imports System.Configuration.ConfigurationManager
Imports log4net

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the field name from the list's fieldId attribute and writes the HTML-decoded selected
    ''' value into that field of _table. It then selects the matching lookup entry and sets
    ''' _radioPostback and _dynamicRadioButton. Any failure is logged and otherwise ignored.
    ''' </summary>
    Protected Sub RadioButtonList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If TypeOf sender Is RadioButtonList Then
                Dim FieldIndex As String
                Dim isDynamicArray As String
                Dim isDynamicArrayRadiobutton As Boolean = False
                Dim tempRadioButton As RadioButtonList = CType(sender, RadioButtonList)
                Dim fieldName As String = tempRadioButton.Attributes("fieldId")
                FieldIndex = tempRadioButton.SelectedItem.Attributes("indexId")
                Dim startsWithBlank As String = tempRadioButton.Attributes("StartsWithBlank")
                Dim item As System.Web.UI.WebControls.ListItem = tempRadioButton.SelectedItem
                Dim intPosn As Integer = tempRadioButton.SelectedIndex
                isDynamicArray = tempRadioButton.Attributes("isDynamicArray")
                Boolean.TryParse(isDynamicArray, isDynamicArrayRadiobutton)
                ' A failed assignment is swallowed here, so isWrite is set in ViewState only when
                ' the value is stored. The lookup selection below still runs either way.
                Try
                    _table.Fields(fieldName).Value = System.Web.HttpUtility.HtmlDecode(tempRadioButton.SelectedValue)
                    ViewState("isWrite") = "True"
                Catch ex As Exception
                End Try
                ' With StartsWithBlank true, the lookup index is one past the radio index; for
                ' example, radio index 2 selects lookup index 3. A non-boolean attribute text
                ' makes CBool throw, which the outer handler logs.
                If Not (String.IsNullOrEmpty(startsWithBlank)) AndAlso CBool(startsWithBlank) Then
                    _table.Fields(fieldName).LookupValues.SelectIndex(tempRadioButton.SelectedIndex + 1)
                Else
                    _table.Fields(fieldName).LookupValues.SelectIndex(tempRadioButton.SelectedIndex)
                End If
                _radioPostback = True
                _dynamicRadioButton = True
            End If
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while handling radio button selection change", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Takes the integer after the first "Columns=" up to the next ";" or the end. For example,
    ''' "Rows=3;Columns=4;" leaves "4;", which parses to 4. It returns 1 when the key is absent or
    ''' the text does not parse; "Columns=;" leaves ";", which fails Integer.Parse and gives 1.
    ''' </summary>
    Private Function GetColumnCountForControl(ByVal options As String) As Integer
        Dim colCount As Integer = 1
        Try
            If Not String.IsNullOrEmpty(options) AndAlso options.Contains("Columns=") Then
                options = options.Trim()
                Dim temp As String = options.Substring(options.IndexOf("Columns=") + 8)
                If temp.Contains(";") AndAlso temp.IndexOf(";") > 0 Then
                    temp = temp.Substring(0, temp.IndexOf(";"))
                    colCount = Integer.Parse(temp)
                ElseIf Not String.IsNullOrEmpty(temp) Then
                    colCount = Integer.Parse(temp)
                End If
            End If
        Catch ex As Exception

        End Try
        Return colCount
    End Function

    ''' <summary>
    ''' Works like the column reader but on the first "Rows=", which may sit inside a longer key
    ''' such as "MaxRows=". For example, "Rows=2" gives 2, while "Rows=x;" fails to parse and
    ''' returns 1.
    ''' </summary>
    Private Function GetRowCountForControl(ByVal options As String) As Integer
        Dim rowCount As Integer = 1
        Try
            If Not String.IsNullOrEmpty(options) AndAlso options.Contains("Rows=") Then
                options = options.Trim()
                Dim temp As String = options.Substring(options.IndexOf("Rows=") + 5)
                If temp.Contains(";") AndAlso temp.IndexOf(";") > 0 Then
                    temp = temp.Substring(0, temp.IndexOf(";"))
                    rowCount = Integer.Parse(temp)
                ElseIf Not String.IsNullOrEmpty(temp) Then
                    rowCount = Integer.Parse(temp)
                End If
            End If
        Catch ex As Exception

        End Try
        Return rowCount
    End Function

    ''' <summary>
    ''' Of its parameters, the method uses the position and size strings, node, targetControl, and
    ''' the three attribute strings. Any exception is logged, and nothing is added to targetControl.
    ''' </summary>
    Private Sub CreateControlTabStrip(ByVal strTop As String, ByVal strLeft As String, _
                                     ByVal strWidth As String, _
                                     ByVal strHeight As String, _
                                     ByVal strId As String, _
                                     ByVal strText As String, _
                                     ByVal MultiLine As Boolean, _
                                     ByVal MaxLength As String, _
                                     ByVal strAlign As String, _
                                     ByVal intDecimal As Integer, _
                                     ByVal node As XmlNode, _
                                     ByVal targetControl As Object, ByVal controlName As String, ByVal viewstatePrq As String, ByVal properties As String, ByVal fontPrq As String)



        Try
            Dim tabStrip As New Telerik.Web.UI.RadTabStrip()
            Dim multipage As New Telerik.Web.UI.RadMultiPage()
            Dim tabNodes As XmlNode
            Dim tab As Telerik.Web.UI.RadTab
            Dim tabPage As Telerik.Web.UI.RadPageView
            ' The parser request, font request and custom options travel on the strip as HTML
            ' attributes.
            tabStrip.Attributes.Add("ViewStateParserRequest", viewstatePrq)
            tabStrip.Attributes.Add("fontPrq", fontPrq)
            tabStrip.Attributes.Add("CustomOptions", properties)
            tabStrip.Skin = "braraVio2010"
            tabStrip.EnableEmbeddedSkins = False
            tabStrip.EnableEmbeddedBaseStylesheet = False
            tabStrip.ScrollChildren = True
            tabStrip.PerTabScrolling = True
            tabStrip.ScrollPosition = 2
            ' The running counter keeps every generated ID distinct within the
            ' page. The counter advances after each use.
            multipage.ID = "tabContainer_" & _controlCount
            tabStrip.MultiPageID = multipage.ID
            _controlCount = _controlCount + 1
            multipage.Style.Add("POSITION", "absolute")
            tabStrip.Style.Add("POSITION", "absolute")
            ' Outside a Panel, the strip moves 4px right and the multipage 2px further. For
            ' example, "10px" puts the strip at 14px and the multipage at 16px. Size strings must
            ' be whole numbers with an optional "px", or CInt throws.
            If Not (TypeOf (targetControl) Is Panel) Then
                strLeft = CInt(strLeft.Replace("px", "")) + 4 & "px"
            End If
            tabStrip.Style.Add("left", strLeft)
            multipage.Style.Add("left", CInt(strLeft.Replace("px", "")) + 2 & "px")
            tabStrip.Style.Add("top", strTop)
            tabStrip.Style.Add("width", strWidth)
            ' The multipage is 2px narrower than the strip, 18px lower and 19px shorter. For
            ' example, top "100px" and height "300px" give a multipage top of 118px and a height
            ' of 281px.
            multipage.Style.Add("width", CInt(strWidth.Replace("px", "")) - 2 & "px")
            multipage.BorderColor = System.Drawing.Color.Silver
            multipage.BorderStyle = BorderStyle.Solid
            multipage.BorderWidth = Unit.Pixel(1)
            multipage.Style.Add("top", CInt(strTop.Replace("px", "")) + 18 & "px")
            multipage.Style.Add("height", CInt(strHeight.Replace("px", "")) - 19 & "px")
            ' The first tab and the first page view start selected together.
            tabStrip.SelectedIndex = CType("0", Integer)
            multipage.SelectedIndex = CType("0", Integer)
            ' Tabs come from the last child of node. Each of its children needs a Title attribute,
            ' and its first child holds that tab's controls.
            For Each tabNodes In node.ChildNodes(node.ChildNodes.Count - 1)
                tabPage = New Telerik.Web.UI.RadPageView()
                tabPage.ID = "tab_" & _controlCount
                _controlCount = _controlCount + 1
                tabPage.Style.Add("background-color", "#F4F3EE")
                ' Each page view takes the next counter value and is linked to its tab through
                ' PageViewID.
                multipage.PageViews.Add(tabPage)
                tab = New Telerik.Web.UI.RadTab
                tab.Text = tabNodes.Attributes("Title").Value
                tab.PageViewID = tabPage.ID
                ' A non-empty TitlePrq is evaluated through the database parser and replaces
                ' Title. If the attribute is missing or _database is Nothing, the error is logged
                ' and the Title text stays.
                Try
                    If _database Is Nothing Then
                        Throw New Exception("Database is null")
                    End If
                    Dim strTitlePrq As String = tabNodes.Attributes("TitlePrq").Value
                    If Not String.IsNullOrEmpty(strTitlePrq) Then
                        tab.Text = _database.Parser.CreateRequest(System.Web.HttpUtility.HtmlDecode(strTitlePrq), OrgDbCreateRequestEnum.OrgPrqEval).Evaluate(OrgDbFieldEvalModesEnum.NoField).ToString()
                    End If
                Catch ex As Exception
                    If _logger.IsErrorEnabled Then
                        _logger.Error("Exception while evaluating titleprq for tabstrip", ex)
                    End If
                End Try
                ' The call gets the tab text after any TitlePrq evaluation.
                HighlightAccesskey(tab.Text)
                For Each node1 As XmlNode In tabNodes.ChildNodes(0)
                    CreateControlsForPage(node1, tabPage)
                Next
                tabStrip.Tabs.Add(tab)
            Next
            ' The multipage and strip are added only after every tab is built, so an exception
            ' partway through adds neither.
            targetControl.Controls.Add(multipage)
            targetControl.Controls.Add(tabStrip)
        Catch ex As Exception
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while creating tabstrip control", ex)
            End If
        End Try

    End Sub

    Private Sub CreateControlActiveX(ByVal strTop As String, ByVal strLeft As String, _
                                 ByVal strWidth As String, _
                                 ByVal strHeight As String, _
                                 ByVal strId As String, _
                                 ByVal strText As String, _
                                 ByVal strAlign As String, ByVal defaultFont As Boolean, ByVal FontArray As Collection, ByVal targetControl As Object, ByVal controlName As String, _
                                 ByVal tooltip As String, ByVal customOptions As String, ByVal isDynamicArray As Boolean, ByVal fontPrq As String, ByVal viewStateParserRequest As String, ByVal dynamicParserRequest As String)

    End Sub

End Class
End Namespace
