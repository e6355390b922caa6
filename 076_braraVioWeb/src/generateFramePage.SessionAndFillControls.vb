' Prepares a record page for rendering. It checks a session login flag, reads layout paths and the
' server and database objects from the session, loads default and user fonts, and on PreRender
' fills the controls of pnlPage from the current record of _table. Session access goes through
' ReadSession and WriteSession, which lock on the session's SyncRoot. ReadInitialSessionValues
' must run before LoadingCacheValues, because it sets _fullConfigFile, and getTable returns
' Nothing until it has run.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports braraVio.Web.Resources
Imports braraVio.Interop.DbServer
Imports Telerik.Web.UI
Imports log4net
Imports log4net.LogicalThreadContext

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits System.Web.UI.Page

#Region " Member variables "

    ''' <summary>
    ''' Variables holding the default fonts
    ''' </summary>
    ''' <remarks></remarks>
    Private _defFonts As DefaultFonts


    ''' <summary>
    ''' List of alle user defined font styles
    ''' </summary>
    ''' <remarks></remarks>
    Private _userFonts As SortedList(Of String, BaseFont)

    ''' <summary>
    ''' Holds the braravio server object
    ''' </summary>
    ''' <remarks></remarks>
    Private _server As Object

    ''' <summary>
    ''' Holds the braravio database object
    ''' </summary>
    ''' <remarks></remarks>
    Private _database As Interop.DbServer.Database

    ''' <summary>
    ''' Enabled from the table's CanMark right and given the marked or unmarked icon in the
    ''' PreRender handler.
    ''' </summary>
    Protected WithEvents btnImgMark As Global.System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Items with the values new, save, savenew, copy, delete, deletedetail and mark are disabled
    ''' by FillControlsWithData according to the table's rights.
    ''' </summary>
    Protected WithEvents menuPage As Global.Telerik.Web.UI.RadContextMenu

    ''' <summary>
    ''' Root container that Updatecontrol passes to FillControlsWithData; it is cleared together
    ''' with pnlList when the table cannot be read.
    ''' </summary>
    Protected WithEvents pnlPage As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents pnlList As Global.System.Web.UI.WebControls.Panel

#End Region

#Region " Internal functions "

    ''' <summary>
    ''' Applies the cached default font to one control by testing its runtime type from top to
    ''' bottom. TextBox and RadMaskedTextBox take InputFont, and the grid item style takes
    ''' ListFont's family and size. Family and size go into the inline Style collection as CSS
    ''' values, while the color is parsed from an HTML color string. Unmatched types are left
    ''' untouched. Failures are logged and not rethrown.
    ''' </summary>
    Private Sub AddDefaultFont(ByRef obj As Object)
        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("Adding default font for control => {0}", obj.GetType.ToString)

            Dim dfSettings As DefaultFonts = _defFonts
            ' Only the first matching Case runs. RadioButton derives from CheckBox, so a
            ' RadioButton stops at the CheckBox case, which sets the same StaticFont values.
            Select Case True
                Case TypeOf obj Is RadDatePicker
                    With CType(obj, RadDatePicker)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadTimePicker
                    With CType(obj, RadTimePicker)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadDateTimePicker
                    With CType(obj, RadDateTimePicker)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is GridTableItemStyle
                    With CType(obj, GridTableItemStyle)
                        .Font.Name = dfSettings.ListFont.Family
                        ' The size is expected as a string such as "10pt". Stripping "pt" leaves
                        ' "10", which becomes FontUnit.Point(10). A value in another unit, such as
                        ' "12px", fails in CInt and ends in the Catch below.
                        .Font.Size = FontUnit.Point(CInt(dfSettings.ListFont.Size.Replace("pt", "")))
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadComboBox
                    With CType(obj, RadComboBox)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is DropDownList
                    With CType(obj, DropDownList)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadMaskedTextBox
                    With CType(obj, RadMaskedTextBox)
                        .Style.Add("font-family", dfSettings.InputFont.Family)
                        .Style.Add("font-size", dfSettings.InputFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.InputFont.Color)
                        .Font.Italic = dfSettings.InputFont.Italic
                        .Font.Bold = dfSettings.InputFont.Bold
                        .Font.Underline = dfSettings.InputFont.Underline
                    End With
                Case TypeOf obj Is Label
                    With CType(obj, Label)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is CheckBox
                    With CType(obj, CheckBox)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is TextBox
                    With CType(obj, TextBox)
                        .Style.Add("font-family", dfSettings.InputFont.Family)
                        .Style.Add("font-size", dfSettings.InputFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.InputFont.Color)
                        .Font.Italic = dfSettings.InputFont.Italic
                        .Font.Bold = dfSettings.InputFont.Bold
                        .Font.Underline = dfSettings.InputFont.Underline
                    End With
                Case TypeOf obj Is Button
                    With CType(obj, Button)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadioButton
                    With CType(obj, RadioButton)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
                Case TypeOf obj Is RadioButtonList
                    With CType(obj, RadioButtonList)
                        .Style.Add("font-family", dfSettings.StaticFont.Family)
                        .Style.Add("font-size", dfSettings.StaticFont.Size)
                        .ForeColor = ColorTranslator.FromHtml(dfSettings.StaticFont.Color)
                        .Font.Italic = dfSettings.StaticFont.Italic
                        .Font.Bold = dfSettings.StaticFont.Bold
                        .Font.Underline = dfSettings.StaticFont.Underline
                    End With
            End Select

            dfSettings = Nothing
        Catch ex As Exception
            If _logger.IsErrorEnabled Then _logger.Error("Exception while adding default font properties", ex)
        End Try
    End Sub

    Private Sub FillControlsWithSearchSQL(ByVal recordOid As String, ByVal tableLayout As String)

    End Sub

    ''' <summary>
    ''' Method to export the list within the recordList
    ''' </summary>
    ''' <param name="sender">Sender object</param>
    ''' <param name="e">EventArgs object</param>
    ''' <remarks></remarks>
    Protected Sub ExportTo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

    End Sub

    ''' <summary>
    ''' Returns 19 when _showTableHeader is True and 0 otherwise.
    ''' </summary>
    Private Function GetTopValue() As Integer
        If _showTableHeader Then
            Return 19
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the requested table
    ''' </summary>
    ''' <param name="tableName">Table name</param>
    ''' <returns>A table object or nothing</returns>
    ''' <remarks></remarks>
    Private Function getTable(ByVal tableName As String) As Interop.DbServer.Table

        If _logger.IsDebugEnabled Then _logger.DebugFormat("Get table => {0}", tableName)

        ' _database is assigned in ReadInitialSessionValues; before that runs, this returns
        ' Nothing instead of throwing.
        If Not _database Is Nothing Then
            Return _database.Tables(tableName)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Passes _fullConfigFile to CacheSupport, so ReadInitialSessionValues must already have set
    ''' it.
    ''' </summary>
    Private Sub LoadingCacheValues()
        _defFonts = CacheSupport.GetDefaultFonts(Page, _fullConfigFile)
        _userFonts = CacheSupport.GetUserFonts(Page, _fullConfigFile)
    End Sub

    ''' <summary>
    ''' Throws ApplicationException with the resource message when the Login entry is absent or
    ''' converts to False. A value that CBool cannot convert raises InvalidCastException instead.
    ''' </summary>
    Private Sub CheckLogin()
        If _logger.IsDebugEnabled Then _logger.Debug("Checking if user is logged in")
        If (ReadSession("Login") Is Nothing OrElse CBool(ReadSession("Login")) = False) Then Throw New ApplicationException(ErrorString.UserNotLoggedIn)
        If _logger.IsDebugEnabled Then _logger.Debug("User is logged in")
    End Sub

    ''' <summary>
    ''' Copies the generic flag and the layout and template paths from the session, obtains the
    ''' server and database objects, and requires config.xml in the layout folder. A missing
    ''' mLayoutPath or mTemplatePath entry makes ToString throw. A missing config file throws with
    ''' the layout path in the message.
    ''' </summary>
    Private Sub ReadInitialSessionValues()

        If _logger.IsDebugEnabled Then _logger.Debug("Reading initial session values")

        ' CBool(Nothing) is False in Visual Basic, so an absent mGeneric entry means not generic.
        _isGeneric = CBool(ReadSession("mGeneric"))

        _layoutPath = ReadSession("mLayoutPath").ToString
        _templatePath = ReadSession("mTemplatePath").ToString

        _server = WebSupport.GetBraravioServerObject()
        _database = WebSupport.GetBraravioDatabaseObject()

        ' Defaults both workspace keys to an empty string, so the logging context below gets ""
        ' rather than Nothing for them.
        If ReadSession("WorkspaceGroup") Is Nothing Then WriteSession("WorkspaceGroup", "")
        If ReadSession("Workspace") Is Nothing Then WriteSession("Workspace", "")

        ' For a layout path C:\Layouts\A this gives C:\Layouts\A\config.xml.
        _fullConfigFile = _layoutPath & "\config.xml"

        'Check existance of config.xml
        If _logger.IsDebugEnabled Then _logger.Debug("Checking for config.xml")
        If Not System.IO.File.Exists(_fullConfigFile) Then Throw New Exception(String.Format(ErrorString.ConfigXmlNotFound, _layoutPath))

        'Loading the NDC context
        LogicalThreadContext.Properties("Username") = _database.Users.CurrentUser.Name
        ' The user name and workspace values are stored as log4net logical-thread properties, so
        ' log layouts can include them in events logged later on this logical thread.
        LogicalThreadContext.Properties("WorkspaceGroup") = ReadSession("WorkspaceGroup")
        LogicalThreadContext.Properties("Workspace") = ReadSession("Workspace")
    End Sub

    ''' <summary>
    ''' Reads and writes both lock Session.SyncRoot, so concurrent requests sharing a session do not
    ''' touch the collection at the same moment. Each lock covers a single access, so a read
    ''' followed by a write, as in ReadInitialSessionValues, is two separate steps.
    ''' </summary>
    Private Sub WriteSession(ByVal key As String, ByVal value As Object)
        SyncLock Session.SyncRoot
            Session(key) = value
        End SyncLock
    End Sub

    Private Function ReadSession(ByVal key As String) As Object

        Dim returnValue As Object

        SyncLock Session.SyncRoot
            returnValue = Session(key)
        End SyncLock

        Return returnValue

    End Function


    ''' <summary>
    ''' Does nothing when _close is set. Otherwise it refreshes the controls from the current
    ''' record, unless search SQL data or a report is being shown. It then sets the navigation-bar
    ''' session flag and updates the mark button. Exceptions inside are caught without logging, so
    ''' rendering continues with whatever state the controls had reached.
    ''' </summary>
    Private Sub generateFramePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Check if record is mark or not
        If _close Then Exit Sub

        If Not _table Is Nothing Then
            Try
                If Not _showSearchSQLData And Not _getReport Then
                    Updatecontrol()
                End If

                SetSelectedTable()

                Me.btnImgMark.Enabled = _table.CanMark

                ' At Eof there is no current record, so the icon keeps its previous URL.
                If Not _table.Eof Then
                    If (_table.Marked) Then
                        btnImgMark.ImageUrl = "~/Library/Images/Icons/title_marked.png"
                    Else
                        btnImgMark.ImageUrl = "~/Library/Images/Icons/title_unmarked.png"
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills pnlPage when the table grants read access. At Eof it first moves to the first record
    ''' so there is a record to display. Without read access, both panels are emptied and a warning
    ''' is logged.
    ''' </summary>
    Private Sub Updatecontrol()
        If Not _table Is Nothing Then
            With _table
                If .CanRead Then
                    If .Eof Then .GoTop()
                    FillControlsWithData(pnlPage, _override)
                Else
                    pnlPage.Controls.Clear()
                    pnlList.Controls.Clear()

                    If _logger.IsWarnEnabled Then _logger.WarnFormat("No permission for this table => {0}", _table.Name)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sets TableNavibarLoaded to True the first time this runs with _setTable on and a table
    ''' present; later calls leave it unchanged.
    ''' </summary>
    Private Sub SetSelectedTable()
        If _setTable AndAlso Not _table Is Nothing AndAlso ReadSession("TableNavibarLoaded") Is Nothing Then WriteSession("TableNavibarLoaded", True)
    End Sub

    ''' <summary>
    ''' Needs _table to be set. The key reloadTableNavibar with type String makes a repeated
    ''' registration in the same request a no-op.
    ''' </summary>
    Private Sub ReloadTableNavibar()
        ScriptManager.RegisterClientScriptBlock(Page, GetType(String), "reloadTableNavibar", "UpdateCurrentTable('" & _table.Name & "');", True)
    End Sub

    ''' <summary>
    ''' Fills each direct child of objectWithControls, which is accessed late-bound and must expose
    ''' a Controls collection. The mode is read, or write when the record is new or ViewState marks
    ''' writing or new, and the same mode goes to every fill method. Nested Panel and RadMultiPage
    ''' children are passed to their own fill methods.
    ''' </summary>
    Private Sub FillControlsWithData(ByVal objectWithControls As Object, Optional ByVal override As Boolean = False)
        Dim sortedControls As SortedList(Of String, Control)
        Dim evalMode As OrgDbFieldEvalModesEnum
        Dim key As String

        Try
            If _logger.IsDebugEnabled Then _logger.DebugFormat("FillControlsWithData called for: {0} / Override: {1}", objectWithControls.GetType.ToString, override.ToString)

            evalMode = OrgDbFieldEvalModesEnum.orgDbFieldEvalModeRead
            If _newRecord Then evalMode = OrgDbFieldEvalModesEnum.orgDbFieldEvalModeWrite
            ' Only the string "True" switches to write mode; any other value, or none, keeps the
            ' mode set above.
            If ViewState("isWrite") IsNot Nothing AndAlso ViewState("isWrite") = "True" Then evalMode = OrgDbFieldEvalModesEnum.orgDbFieldEvalModeWrite
            If ViewState("isNew") IsNot Nothing AndAlso ViewState("isNew") = "True" Then evalMode = OrgDbFieldEvalModesEnum.orgDbFieldEvalModeWrite

            sortedControls = New SortedList(Of String, Control)

            ' Controls are keyed by full type name, so they are processed in sorted order grouped
            ' by type, not in page order. Names containing RadioButton, which includes
            ' RadioButtonList, get an "a" prefix. Under the culture-aware default string comparer
            ' this sorts them ahead of System and Telerik names, so they fill first. A duplicate
            ' gets "1" appended until unique: a second TextBox becomes ...TextBox1 and a third
            ' ...TextBox11, keeping same-type controls in their original order.
            For Each ctrl As Control In objectWithControls.Controls
                key = ctrl.GetType.ToString
                If key.Contains("RadioButton") Then key = "a" & key
                Do While sortedControls.ContainsKey(key)
                    key &= "1"
                Loop
                sortedControls.Add(key, ctrl)
            Next

            For Each ctrl As Control In sortedControls.Values
                If _logger.IsDebugEnabled Then _logger.DebugFormat("Filling control with type => {0}", ctrl.GetType.ToString)

                AddDefaultFont(ctrl)

                ' Only the first matching Case runs. RadioButton derives from CheckBox, so it is
                ' tested before CheckBox; reordering these cases changes which fill method runs.
                Select Case True
                    Case TypeOf ctrl Is Panel
                        FillControlPanel(CType(ctrl, Panel))
                    Case TypeOf ctrl Is RadMultiPage
                        FillControlRadMultiPage(CType(ctrl, RadMultiPage))
                    Case TypeOf ctrl Is Label
                        FillControlLabel(CType(ctrl, Label), override, evalMode)
                    Case TypeOf ctrl Is TextBox
                        FillControlTextbox(CType(ctrl, TextBox), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is DropDownList
                        FillControlDropDownList(CType(ctrl, DropDownList), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadioButton
                        FillControlRadioButton(CType(ctrl, RadioButton), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is CheckBox
                        FillControlCheckbox(CType(ctrl, CheckBox), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadioButtonList
                        FillControlRadioButtonList(CType(ctrl, RadioButtonList), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is Button
                        FillControlButton(CType(ctrl, Button), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadComboBox
                        FillControlDropDownListEditable(CType(ctrl, RadComboBox), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadDateTimePicker
                        FillControlDateTimePicker(CType(ctrl, RadDateTimePicker), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadTimePicker
                        FillControlTimePicker(CType(ctrl, RadTimePicker), override, evalMode, objectWithControls)
                    Case TypeOf ctrl Is RadDatePicker
                        FillControlDatePicker(CType(ctrl, RadDatePicker), override, evalMode, objectWithControls)
                End Select

                ' These run for every control after the type-specific fill, whether or not a Case
                ' matched.
                CheckViewstateParserRequest(ctrl, evalMode)
                AddUserFontForFormControl(ctrl, evalMode)
                HighlightTabWithData(objectWithControls, ctrl)
            Next

            ' The menu is narrowed only for an existing record. For a new record, the items keep
            ' their enabled state. savenew is disabled when either write or insert rights are
            ' missing.
            If ViewState("isNew") = "False" And Not _newRecord Then
                With _table
                    If Not .CanDeleteDetail Then menuPage.FindItemByValue("deletedetail").Enabled = False
                    If Not .CanDeleteRecord Then menuPage.FindItemByValue("delete").Enabled = False
                    If Not .CanWriteRecord Then
                        menuPage.FindItemByValue("save").Enabled = False
                        menuPage.FindItemByValue("savenew").Enabled = False
                    End If
                    If Not .CanInsert Then
                        menuPage.FindItemByValue("new").Enabled = False
                        menuPage.FindItemByValue("savenew").Enabled = False
                        menuPage.FindItemByValue("copy").Enabled = False
                    End If
                    If Not .CanMark Then menuPage.FindItemByValue("mark").Enabled = False
                End With
            End If
        Catch ex As Exception
            ' Logged as fatal and not rethrown. Because the loop is inside this Try, a failure
            ' leaves the remaining controls and the menu unprocessed.
            If _logger.IsFatalEnabled Then _logger.Fatal("Exception while filling controls with data", ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
