' Builds a radio-button group for one field of the current record and adds it to a target
' container on a dynamically generated page. The option string selects the mode. With both
' columns= and rows= it lays out separate absolutely positioned RadioButtons in a grid from the
' field's lookup values. With Columns= alone it walks the field's lookup table. Otherwise a
' RadioButtonList is styled and placed either inside a bordered frame panel or directly in the
' target. All IDs come from the page-wide _controlCount counter, and visibility depends on _table,
' _newRecord, _activeLayout, _searchSQL and ViewState("isNew").
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports braraVio.systemHelper
Imports Telerik.Web.UI
Imports braraVio.Web.Helpers
Imports braraVio.Web.State
Imports braraVio.Web.wcfHelper
Imports braraVio.Web.Tools
Imports braraVio.Web.Interop

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits Page

#Region "CreateRadioButtonControl"
    ''' <summary>
    ''' Positions and sizes arrive as strings such as "120px" and are turned into integers by
    ''' stripping "px", so strTop, strLeft and usually strHeight must hold whole pixel numbers.
    ''' targetControl is late-bound and only needs a Controls collection. Grid and lookup layouts
    ''' add their buttons to targetControl itself, while the list form goes into the frame panel or
    ''' the target.
    ''' </summary>
    Private Sub CreateControlRadio(strTop As String, strLeft As String, strWidth As String, strHeight As String, strId As String, strText As String, _
                                   strAlign As String, defaultFont As Boolean, FontArray As Collection, targetControl As Object, _
                                   controlName As String, tooltip As String, customOptions As String, _
                                   isDynamicArray As Boolean, fontPrq As String, viewStateParserRequest As String, _
                                   dynamicParserRequest As String)

        ' Every failure below, such as a missing field, an unparsable position or a bad option,
        ' ends in the outer Catch and is only logged, so the field is left without a control
        ' instead of the page failing.
        Try
            If _logger.IsDebugEnabled Then
                _logger.Debug("Creating radio button control")
            End If

            ' A field name is needed because every lookup below indexes _table.Fields by it. The
            ' thrown exception is caught by the outer handler and only logged.
            If String.IsNullOrEmpty(strId) Then
                Throw New NullReferenceException("no field for control")
            End If

            Dim radioButtons As New RadioButtonList
            ' Flags are plain substring tests on the upper-cased option string, so "NOFRAME" also
            ' matches when it is embedded inside a longer option text.
            Dim noFrame As Boolean = customOptions.ToUpper.Contains("NOFRAME")
            Dim noButtonText As Boolean = customOptions.ToUpper.Contains("NOBUTTONTEXT")

            ' DOPOSTBACK_ overrides the caller's isDynamicArray. Setting it turns postback on,
            ' unless its value reads "false" in any case, which turns it off again. The second
            ' test runs last and so wins.
            If DataSupport.IsPropertySet(customOptions, "DOPOSTBACK_") Then
                isDynamicArray = true
            End If

            If DataSupport.GetPropertyValue(customOptions, "DOPOSTBACK_").ToLower = "false" Then
                isDynamicArray = false
            End If

            Dim isEvenColumns As Boolean = DataSupport.IsPropertySet(customOptions, "EVENCOLUMNS")
            Dim controlsCreated As Boolean = False

            ' The panel is the visible frame. Its ID takes a counter value even when NOFRAME means
            ' it is never added to the page.
            Dim radioPanel As New Panel
            radioPanel.ID = String.Format("radiopanel_{0}", _controlCount)
            _controlCount += 1

            ' Without a frame there is no border or caption band, so the group moves up 11px:
            ' "120px" becomes "109". Only tops written with a px suffix are shifted.
            If noFrame AndAlso strTop.Contains("px") Then
                strTop = Unit.Parse(CType(CType(strTop.Replace("px", ""), Integer) - 11, String)).ToString
            End If

            ' For a new record whose lookup is a selection list, the first entry is preselected so
            ' the group starts with a value.
            If _newRecord Then
                If _table.Fields(strId).LookupValues.Options = braraVio.Interop.DbServer.OrgDbPersistVarEnum.ODVAR_SELECTIONLIST Then
                    _table.Fields(strId).LookupValues.SelectIndex(0) ' set default value for combo
                End If
            End If

            ' When the record set is at its end, the group is still shown for search-mask layouts,
            ' for new records (flag or ViewState "isNew" = "True"), when DisplayEof_ is set, or on
            ' a search-SQL page. In every other case the method returns before creating anything.
            ' The VB Or evaluates all three terms.
            If _table.Eof Then
                If (_activeLayout.ToLower.StartsWith("searchmask_")) Then
                    If _logger.IsDebugEnabled Then
                        _logger.DebugFormat("display radiobuttons => {0} in layout => {1}", strId, _activeLayout)
                    End If
                ElseIf _newRecord Or Me.ViewState("isNew") = "True" Or DataSupport.IsPropertySet(customOptions, "DisplayEof_") Then
                    If _logger.IsDebugEnabled Then
                        _logger.DebugFormat("display radiobuttons => {0} in layout => {1}", strId, _activeLayout)
                    End If
                Else
                    If _searchSQL Then
                        If _logger.IsDebugEnabled Then
                            _logger.DebugFormat("display radiobuttons searchsql => {0} in layout => {1}", strId, _activeLayout)
                        End If
                    Else
                        If _logger.IsDebugEnabled Then
                            _logger.DebugFormat("hide radiobuttons => {0} in layout => {1}", strId, _activeLayout)
                        End If
                        Return
                    End If
                End If
            End If


            ' Grid mode, matched case-insensitively. Columns fill top to bottom, taking up to
            ' intRows values each before moving right. With 5 values, 2 columns and 3 rows, column
            ' 1 gets values 0–2 and column 2 gets values 3–4. The RadioButtonList stays hidden,
            ' and the separate buttons share GroupName so the browser allows one choice.
            If customOptions.ToLower.Contains("columns=") And customOptions.ToLower.Contains("rows=") Then

                Dim intColumns As Integer = GetColumnCountForControl(customOptions) ' Integer String Option
                Dim intRows As Integer = GetRowCountForControl(customOptions) ' Integer String Option
                radioButtons.Visible = False
                Dim isDynamicRadio As Boolean = False
                If (isDynamicArray) Then isDynamicRadio = True
                ' Here top and left must be bare integers after removing "px". A percentage or
                ' empty value throws and ends the whole method through the outer handler.
                Dim radioTop As Integer = CType(strTop.Replace("px", "").Trim(), Integer)
                Dim radioLeft As Integer = CType(strLeft.Replace("px", "").Trim(), Integer)
                Dim lblTop As Integer = radioTop
                Dim lblLeft As Integer = radioLeft
                ' Each lookup text is paired with its original position, so the indexId attribute
                ' keeps the lookup index even when blank entries are skipped in the layout.
                Dim radioValuesIndexes As New List(Of ValueIndex)
                Dim index As Integer = 0
                For Each c As String In _table.Fields(strId).LookupValues.Value
                    Dim vi As ValueIndex
                    vi.value = c
                    vi.index = index
                    radioValuesIndexes.Add(vi)
                    index += 1
                Next

                ' Width falls back to 147 when parsing fails. A "%" width is read as a bare number
                ' and then used as pixels for column spacing, so "300px" and "300%" both give 300.
                Dim ctrlWidth As Integer = 147
                Try
                    If strWidth.Contains("px") Then
                        ctrlWidth = Integer.Parse(strWidth.Replace("px", ""))
                    Else
                        ctrlWidth = Integer.Parse(strWidth.Replace("%", ""))
                    End If
                Catch ex As Exception
                End Try

                ' Column pitch is the width divided by the column count, rounded by VB's Integer
                ' conversion: 300/4 gives 75, and 147/2 = 73.5 rounds to the even 74.
                Dim diff As Integer = CType(ctrlWidth / intColumns, Integer)

                ' check font-size in style 
                Dim radButton As RadioButton = New RadioButton
                ' This scratch button is never added to the page. It only receives the default
                ' font so its font-size style can be read below to scale the spacing.
                AddDefaultFont(radButton)

                ' defaults 8pt
                Dim defDiffLeft As Integer = diff
                ' These are the offsets for an 8pt font: the first column is indented 4px, row 1
                ' sits 16px below the top, and later rows step 16px each.
                Dim defDiffTopRadio As Integer = 4
                Dim defDiffTopLbl As Integer = 16
                Dim defBasicLineSpacing As Integer = 16 ' value is half of wanted spacing

                ' A default font given in pt other than 8 rescales the spacing. 10pt gives line
                ' spacing 20, row step 20 and column indent 5, and 9pt gives 18, 18 and 5 after
                ' Ceiling. Any missing or unparsable size keeps the 8pt values.
                Try
                    Dim strRadioFontSize As String = radButton.Style("font-size")
                    If strRadioFontSize.Contains("pt") Then
                        Dim iFontSize As Integer = CType(strRadioFontSize.Replace("pt", "").Trim, Integer)
                        If iFontSize <> 8 Then
                            defBasicLineSpacing = Math.Ceiling(iFontSize * 2)
                            defDiffTopLbl = Math.Ceiling(iFontSize * 2)
                            defDiffTopRadio = Math.Ceiling(iFontSize / 2)

                        End If
                    End If
                Catch ex As Exception
                End Try

                Dim idx As Integer = 0
                ' Column 1 is only indented by defDiffTopRadio, while column n starts (n-1)
                ' pitches to the right. With left 100 and pitch 75, column 1 is at 104 and column
                ' 3 at 250.
                For colCnt As Integer = 1 To intColumns
                    If colCnt > 1 Then
                        lblLeft = radioLeft + (defDiffLeft * (colCnt - 1))
                    Else
                        lblLeft = radioLeft + defDiffTopRadio
                    End If

                    For rowCnt As Integer = 1 To intRows
                        If radioValuesIndexes.Count - 1 >= idx Then

                            ' Row 1 sits defBasicLineSpacing below the top, and row n > 1 sits at
                            ' defDiffTopLbl*n. With 8pt defaults and top 50, rows land at 66, 82
                            ' and 98.
                            If rowCnt > 1 Then
                                lblTop = radioTop + defDiffTopLbl * rowCnt
                            Else
                                lblTop = radioTop + defBasicLineSpacing
                            End If

                            Dim radio As New RadioButton

                            AddDefaultFont(radio)

                            radio.Style.Add("position", "absolute")
                            radio.Style.Add("top", Unit.Parse(lblTop.ToString).ToString)
                            radio.Style.Add("left", Unit.Parse(lblLeft.ToString).ToString)

                            ' The custom attributes carry the field name, the original lookup
                            ' index and the postback flag into the rendered markup. The shared
                            ' GroupName ties the separate buttons into one exclusive choice.
                            radio.Attributes.Add("controlName", controlName)
                            radio.Attributes.Add("fontPrq", fontPrq)
                            radio.Attributes.Add("fieldToSave", strId)
                            radio.Attributes.Add("fieldId", strId)
                            radio.Attributes.Add("indexId", radioValuesIndexes(idx).index)
                            radio.Attributes.Add("groupedName", strId)
                            radio.Attributes.Add("isDynamicArray", isDynamicArray)
                            radio.Style.Add("white-space", "nowrap")

                            radio.Text = radioValuesIndexes(idx).value
                            radio.GroupName = strId
                            radio.Attributes.Add("viewStateParserRequest", viewStateParserRequest)
                            ' IDs combine a fixed prefix with the page-wide counter. The counter
                            ' must advance after each use to keep IDs unique within the page.
                            radio.ID = String.Format("rdb_{0}", _controlCount)
                            _controlCount += 1

                            ' With postback on, each button submits the page when it changes and
                            ' is routed to RadioButton_SelectedIndexChanged.
                            If isDynamicRadio Then
                                radio.AutoPostBack = True
                                AddHandler radio.CheckedChanged, AddressOf RadioButton_SelectedIndexChanged
                            End If

                            ' Blank lookup texts are not rendered. Decrementing rowCnt makes the
                            ' For loop reuse that row for the next value while idx still moves
                            ' past the blank, so values "A", "", "B" in one column fill rows 1 and
                            ' 2 with no gap.
                            If Not String.IsNullOrEmpty(radio.Text) Then
                                targetControl.Controls.Add(radio)
                            Else
                                rowCnt -= 1
                            End If

                        End If
                        idx += 1
                    Next
                Next

                ' This marks that separate buttons replace the list. The final step then skips
                ' adding the RadioButtonList and its handler.
                controlsCreated = True

            ElseIf customOptions.Contains("Columns=") Then

                ' This mode is reached when "Columns=" appears with that exact casing and no rows=
                ' option is given.
                Dim intColumns As Integer = GetColumnCountForControl(customOptions)

                Dim isDynamicRadio As Boolean = False
                If (isDynamicArray) Then isDynamicRadio = True

                Dim radioTop As Integer = CType(strTop.Replace("px", "").Trim(), Integer)
                Dim radioLeft As Integer = CType(strLeft.Replace("px", "").Trim(), Integer)
                Dim lblTop As Integer = radioTop
                Dim lblLeft As Integer = radioLeft
                Dim sortedRadioList As New SortedList(Of String, List(Of ValueIndex))

                Dim total As Integer = 0
                Dim columnsCount As Integer = 0
                Dim column As Integer = 1

                Dim nonGenericList = New List(Of String)
                ' The lookup table is walked only when the field has one. The current record's oid
                ' is saved first, so the position can be restored after the scan. If the table was
                ' already at its end, no oid is saved and no restore happens.
                If (_table.Fields(strId).LookupValues.Table IsNot Nothing) Then

                    Dim table As braraVio.Interop.DbServer.Table = _table.Fields(strId).LookupValues.Table
                    Dim recId As String = String.Empty

                    If (Not table.Eof) Then
                        recId = table.RecordOid
                    End If

                    ' The scan starts from the first record of the default index, and
                    ' VisibleRecCount fixes the total. columnsCount is the floor of total/columns,
                    ' so 10 records in 3 columns give 3.
                    table.Indexes.ActivateDefault(braraVio.Interop.DbServer.OrgDbNavEnum.ODNAV_NONE)
                    table.GoTop(braraVio.Interop.DbServer.OrgDbNavEnum.ODNAV_BUFSYNC)
                    table.Skip(0)
                    total = table.VisibleRecCount
                    columnsCount = Math.Floor(total / intColumns)

                    Dim checked As Integer = 0
                    Do Until table.Eof
                        ' Each entry's text comes from evaluating the field's lookup parser
                        ' request once per record while the table is advanced one step at a time.
                        Dim itemTextGroup As String = _table.Fields(strId).LookupValues.ParserRequest.Evaluate.ToString
                        If Not controlsCreated Then
                            nonGenericList.Add(itemTextGroup)
                        End If
                        table.Skip(1, braraVio.Interop.DbServer.OrgDbNavEnum.ODNAV_BUFSYNC)
                        checked += 1
                    Loop

                    ' The table is put back on the record it held before the scan, so other code
                    ' using this lookup table keeps its position.
                    If Not String.IsNullOrEmpty(recId) Then
                        table.FindOid(recId)
                    End If

                    table = Nothing

                End If

                ' This is the same width fallback and pitch calculation as in grid mode: 147 when
                ' the width cannot be parsed, with "%" read as plain pixels.
                Dim ctrlWidth As Integer = 147
                Try
                    If strWidth.Contains("px") Then
                        ctrlWidth = Integer.Parse(strWidth.Replace("px", ""))
                    Else
                        ctrlWidth = Integer.Parse(strWidth.Replace("%", ""))
                    End If
                Catch ex As Exception
                End Try

                Dim diff As Integer = CType(ctrlWidth / intColumns, Integer)

                ' check font-size in style 
                Dim radButton As RadioButton = New RadioButton
                AddDefaultFont(radButton)

                ' defaults 8pt
                Dim defDiffLeft As Integer = diff
                Dim defDiffTopRadio As Integer = 4
                Dim defDiffTopLbl As Integer = 16
                Dim defBasicLineSpacing As Integer = 16 ' value is half of wanted spacing

                Try
                    ' This is the same font-size scaling as in grid mode, with 8pt defaults kept
                    ' on any missing or non-pt size.
                    Dim strRadioFontSize As String = radButton.Style("font-size")
                    If strRadioFontSize.Contains("pt") Then
                        Dim iFontSize As Integer = CType(strRadioFontSize.Replace("pt", "").Trim, Integer)
                        If iFontSize <> 8 Then
                            defBasicLineSpacing = Math.Ceiling(iFontSize * 2)
                            defDiffTopLbl = Math.Ceiling(iFontSize * 2)
                            defDiffTopRadio = Math.Ceiling(iFontSize / 2)

                        End If
                    End If
                Catch ex As Exception
                End Try

                Dim idx As Integer = 0
                If sortedRadioList.Count > 0 Then
                    For Each key As String In sortedRadioList.Keys

                        If column > 1 Then
                            lblLeft = radioLeft + (defDiffLeft * (column - 1))
                        Else
                            lblLeft = radioLeft + defDiffTopRadio
                        End If
                        Dim row As Integer = 1

                        For Each radItem In sortedRadioList(key)

                            If row > 1 Then
                                lblTop = radioTop + defDiffTopLbl * row
                            Else
                                lblTop = radioTop + defBasicLineSpacing
                            End If


                            Dim radio As New RadioButton
                            AddDefaultFont(radio)

                            radio.Style.Add("position", "absolute")
                            radio.Style.Add("top", Unit.Parse(lblTop.ToString).ToString)
                            radio.Style.Add("left", Unit.Parse(lblLeft.ToString).ToString)

                            radio.Attributes.Add("controlName", controlName)
                            radio.Attributes.Add("fontPrq", fontPrq)
                            radio.Attributes.Add("fieldToSave", strId)
                            radio.Attributes.Add("fieldId", strId)
                            radio.Attributes.Add("indexId", radItem.index)
                            radio.Attributes.Add("groupedName", strId)
                            radio.Attributes.Add("isDynamicArray", isDynamicArray)
                            radio.Attributes.Add("viewStateParserRequest", viewStateParserRequest)
                            radio.Style.Add("white-space", "nowrap")

                            radio.Text = radItem.value
                            radio.GroupName = strId
                            radio.ID = String.Format("rdb_{0}", _controlCount)
                            _controlCount += 1

                            If isDynamicRadio Then
                                radio.AutoPostBack = True
                                AddHandler radio.CheckedChanged, AddressOf RadioButton_SelectedIndexChanged
                            End If

                            If Not String.IsNullOrEmpty(radio.Text) Then
                                targetControl.Controls.Add(radio)
                            End If

                            idx += 1

                            row += 1
                        Next

                        column += 1
                    Next

                    radioButtons.Visible = False
                    controlsCreated = True

                ElseIf isEvenColumns And controlsCreated Then

                    Dim n As Integer = 0
                    Dim idxCol As Integer = 0

                    For Each radItem In nonGenericList
                        idxCol += 1

                        If column > 1 Then
                            lblLeft = radioLeft + (defDiffLeft * (column - 1))
                        Else
                            lblLeft = radioLeft + defDiffTopRadio
                        End If

                        If idxCol > 1 Then
                            lblTop = radioTop + defDiffTopLbl * idxCol
                        Else
                            lblTop = radioTop + defBasicLineSpacing
                        End If

                        Dim radio As New RadioButton

                        AddDefaultFont(radio)

                        radio.Style.Add("position", "absolute")
                        radio.Style.Add("top", Unit.Parse(lblTop.ToString).ToString)
                        radio.Style.Add("left", Unit.Parse(lblLeft.ToString).ToString)

                        radio.GroupName = strId
                        radio.Text = radItem
                        radio.ID = String.Format("rdb_{0}", _controlCount)
                        _controlCount += 1

                        If isDynamicRadio Then
                            radio.AutoPostBack = True
                            AddHandler radio.CheckedChanged, AddressOf RadioButton_SelectedIndexChanged
                        End If

                        If Not String.IsNullOrEmpty(radio.Text) Then
                            targetControl.Controls.Add(radio)
                        End If

                        If idxCol >= columnsCount Then
                            idxCol = 0
                            column += 1
                        End If

                        n += 1

                    Next

                    radioButtons.Visible = False
                    controlsCreated = True
                Else
                    ' Otherwise the list itself arranges its items in the number of columns given
                    ' by the option string.
                    radioButtons.RepeatColumns = GetColumnCountForControl(customOptions)

                End If

            End If

            ' An explicit font comes from the FontArray keys FaceName, Size (written as pt), Bold,
            ' Italic and Underline, each compared with the string "True". Color is a Win32 color
            ' value that ColorTranslator turns into an HTML color string.
            If Not defaultFont Then

                radioButtons.Style.Add("font-family", FontArray.Item("FaceName"))
                radioButtons.Style.Add("font-size", FontArray.Item("Size") + "pt")

                If FontArray.Item("Bold") = "True" Then
                    radioButtons.Style.Add("font-weight", "bold")
                End If

                If FontArray.Item("Italic") = "True" Then
                    radioButtons.Style.Add("font-style", "italic")
                End If

                If FontArray.Item("Underline") = "True" Then
                    radioButtons.Style.Add("text-decoration", "underline")
                End If

                radioButtons.Style.Add("color", ColorTranslator.ToHtml(ColorTranslator.FromWin32(FontArray.Item("Color"))).ToString)

            Else
                ' The default-font path also forces table layout, so the list renders its items as
                ' table cells.
                AddDefaultFont(radioButtons)
                radioButtons.RepeatLayout = RepeatLayout.Table
            End If

            ' The list always takes an ID and a counter step, even when it is hidden because
            ' separate buttons were built.
            radioButtons.ID = String.Format("rbl_{0}", _controlCount)
            _controlCount += 1

            radioButtons.Attributes.Add("controlName", controlName)
            radioButtons.Attributes.Add("fieldId", strId)
            radioButtons.Attributes.Add("fontPrq", fontPrq)
            radioButtons.Attributes.Add("customOptions", customOptions)
            radioButtons.Attributes.Add("isDynamicArray", isDynamicArray)
            radioButtons.Attributes.Add("viewStateParserRequest", viewStateParserRequest)
            radioButtons.Style.Add("POSITION", "absolute")
            radioPanel.Style.Add("POSITION", "absolute")

            ' The container type is checked by its exact full type name, so only a plain Panel
            ' target avoids the 4px shift. Any other container moves "100px" to "104".
            If Not targetControl.GetType().ToString = "System.Web.UI.WebControls.Panel" Then
                strLeft = CType(CType(strLeft.Replace("px", ""), Integer) + 4, String)
            End If

            radioButtons.Style.Add("left", Unit.Parse(strLeft).ToString)

            ' FixedWidth_ uses the given width minus 2px, so "200px" becomes 198px. Without it the
            ' list fills its container.
            If DataSupport.IsPropertySet(customOptions, "FixedWidth_") Then
                radioButtons.Width = Unit.Parse(CInt(CType(strWidth.Replace("px", ""), Double) - 2) & "px")
            Else
                radioButtons.Width = Unit.Percentage(100)
            End If

            ' The list sits 14px below the top under a captioned frame, and 10px below it when
            ' there is no caption or no frame.
            If Not String.IsNullOrEmpty(strText) AndAlso Not noFrame Then
                radioButtons.Style.Add("top", Unit.Parse(CType(strTop.Replace("px", ""), Integer) + 14).ToString)
            Else
                radioButtons.Style.Add("top", Unit.Parse(CType(strTop.Replace("px", ""), Integer) + 10).ToString)
            End If

            ' The bordered frame starts 6px below the given top and is 6px shorter. The caption
            ' label is placed at the unshifted top with its own background color, so it overlaps
            ' the frame's upper edge.
            If Not noFrame Then

                radioPanel.Style.Add("left", Unit.Parse(strLeft).ToString)
                radioPanel.Style.Add("width", Unit.Parse(strWidth).ToString)
                radioPanel.Style.Add("top", Unit.Parse(CType(strTop.Replace("px", ""), Integer) + 6).ToString)
                radioPanel.Style.Add("height", Unit.Parse(CType(strHeight.Replace("px", ""), Integer) - 6).ToString)

                radioPanel.Style.Add("border", "1px silver solid")

                targetControl.Controls.Add(radioPanel)

                If Not String.IsNullOrEmpty(strText) Then
                    Dim grpLbl As New Label
                    grpLbl.ID = radioPanel.ID & "_label"

                    If targetControl.GetType().ToString = "System.Web.UI.WebControls.Panel" Then
                        grpLbl.Style.Add("POSITION", "absolute")

                    Else
                        grpLbl.Style.Add("POSITION", "absolute")
                        strLeft = Unit.Parse(CType(strLeft.Replace("px", ""), Integer) + 4).ToString
                    End If

                    grpLbl.Style.Add("left", Unit.Parse(CType(Replace(strLeft, "px", "") + 5, Integer)).ToString)
                    grpLbl.Style.Add("top", Unit.Parse(CType(Replace(strTop, "px", "") - 0, Integer)).ToString)
                    grpLbl.CssClass = "ClassFrameLabel"

                    HighlightAccesskey(strText)
                    grpLbl.Text = strText
                    grpLbl.Style.Add("white-space", "nowrap")
                    grpLbl.Attributes.Add("nowrap", "nowrap")
                    grpLbl.Style.Add("background-color", "#C3D9F8")
                    grpLbl.Style.Add("padding-left", "4px")
                    grpLbl.Style.Add("padding-right", "4px")
                    grpLbl.Attributes.Add("fontPrq", fontPrq)

                    AddDefaultFont(grpLbl)

                    targetControl.Controls.Add(grpLbl)
                End If

            End If

            ' Items stack vertically unless "HORIZONTAL" appears anywhere in the upper-cased
            ' options.
            radioButtons.RepeatDirection = RepeatDirection.Vertical

            If customOptions.ToUpper().Contains("HORIZONTAL") Then
                radioButtons.RepeatDirection = RepeatDirection.Horizontal
            End If

            ' The list and its RadioButtonList_SelectedIndexChanged handler are added only when no
            ' separate buttons were built.
            If Not controlsCreated Then
                AddHandler radioButtons.SelectedIndexChanged, AddressOf RadioButtonList_SelectedIndexChanged

                ' Inside a frame the list drops its absolute position and size, so it flows within
                ' the scrollable panel, which now carries the placement. A transparent 4px top
                ' border gives spacing under the frame edge. Without a frame the list goes
                ' straight into the target at its own absolute position.
                If Not noFrame Then
                    radioButtons.Style.Remove("position")
                    radioButtons.Style.Remove("top")
                    radioButtons.Style.Remove("left")
                    radioButtons.Style.Remove("height")
                    radioButtons.Style.Remove("width")

                    radioPanel.Style.Add("overflow", "auto")
                    radioPanel.Style.Add("padding", "6 0 0 0")
                    radioButtons.BorderWidth = Unit.Pixel(4)
                    radioButtons.BorderStyle = BorderStyle.Solid
                    radioButtons.BorderColor = Color.Transparent
                    radioButtons.Style.Add("border-right", "none")
                    radioButtons.Style.Add("border-left", "none")
                    radioButtons.Style.Add("border-bottom", "none")



                    radioPanel.Controls.Add(radioButtons)
                Else
                    targetControl.Controls.Add(radioButtons)
                End If

            End If

        Catch ex As Exception
            ' The error is only logged and not rethrown, so page generation continues with the
            ' remaining controls.
            If _logger.IsErrorEnabled Then
                _logger.Error("Exception while creating radio button control", ex)
            End If
        End Try

    End Sub

#End Region


End Class
End Namespace
