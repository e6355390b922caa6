' Code-behind for a page that builds its content from a table layout XML file named by the
' "layout" query string. Page_Load checks the login and loads session and cache values. It then
' resolves the layout file inside the TableLayouts folder and rejects any path that leaves it.
' Next it sets flags from the layout's name and contents, and renders either list columns or form
' controls through XMLtoHtml. An ApplicationException shows its own message and sets _close, while
' any other exception shows a generic fatal error. Disposed logs the time elapsed since Load
' began.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports log4net
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports braraVio.Core
Imports braraVio.Core.Struct
Imports braraVio.Controls
Imports braraVio.Util
Imports braraVio.Interop
Imports Telerik.Web.UI
Imports System.Xml
Imports System.Xml.XPath
Imports braraVio.Interop.DbServer
Imports braraVio.Object
Imports braraVio.Control

Namespace braraVio.Web
Partial Public Class generateFramePage
    Inherits Page

#Region "declarations"

    ''' <summary>
    ''' Shared by every instance of the page; each log call first checks that its level is enabled.
    ''' </summary>
    Shared _logger As ILog = LogManager.GetLogger(GetType(generateFramePage))

    Protected WithEvents htmler As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents bodyElement As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents myScriptManager As Telerik.Web.UI.RadScriptManager
    Protected WithEvents cssManager As Telerik.Web.UI.RadStyleSheetManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents FormDefaultHeight As System.Web.UI.WebControls.HiddenField
    Protected WithEvents FlipView As System.Web.UI.WebControls.HiddenField
    Protected WithEvents btnSaveDS As System.Web.UI.WebControls.Button
    Protected WithEvents btnNewDS As System.Web.UI.WebControls.Button
    Protected WithEvents btnMarkDS As System.Web.UI.WebControls.Button
    Protected WithEvents btnDelDS As System.Web.UI.WebControls.Button
    Protected WithEvents delDocument As System.Web.UI.WebControls.Button
    Protected WithEvents documentField As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlPageTitle As System.Web.UI.WebControls.Panel
    Protected WithEvents btnImgTenant As System.Web.UI.WebControls.ImageButton
    Protected WithEvents tdTitle As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblPageTitle As System.Web.UI.WebControls.Label
    Protected WithEvents menuTenants As Telerik.Web.UI.RadContextMenu
    Protected WithEvents pnlExport As System.Web.UI.WebControls.Panel
    Protected WithEvents gridBtnPdfImg As System.Web.UI.WebControls.ImageButton
    Protected WithEvents gridBtnExcelImg As System.Web.UI.WebControls.ImageButton
    Protected WithEvents gridBtnCsvImg As System.Web.UI.WebControls.ImageButton
    Protected WithEvents RadMenu1 As Telerik.Web.UI.RadMenu
    Protected WithEvents plcHolder As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents RadAjaxLoadingPanel1 As Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents imgLoading As System.Web.UI.WebControls.Image
    Protected WithEvents RadAjaxLoadingPanel2 As Telerik.Web.UI.RadAjaxLoadingPanel

    ''' <summary>
    ''' Used by CheckFlipLayout to read the TableLayout options of the requested file.
    ''' </summary>
    Private _dataSupport As New DataSupport
    Private _setTable As Boolean = False
    Private _pageChanged As Boolean = False
    Private WithEvents _table As braraVio.Interop.DbServer.Table
    ''' <summary>
    ''' Set at the start of Page_Load and compared with _timeEnd in the Disposed handler to log
    ''' request duration.
    ''' </summary>
    Private _timeStart As TimeSpan
    Private _timeEnd As TimeSpan

    Private _isGeneric As Boolean = False
    Private _layoutPath As String = String.Empty
    Private _templatePath As String = String.Empty
    Private _fullConfigFile As String = String.Empty
    Private _activeLayout As String = String.Empty
    Private _workspace As String = String.Empty
    Private _viewLevel As String = String.Empty

    Private _rdButtonFieldList As New SortedList(Of String, String)
    Private _radioPostback As Boolean = False
    Private _dynamicRadioButton As Boolean = False

    Private _showSearchSQLData As Boolean = False
    Private _getReport As Boolean = False

    Private _newRecord As Boolean = False
    Private _fullLayoutFile As String
    Private _iconPath As String = "\Icons\"

    ''' <summary>
    ''' Appended to _layoutPath to form the layouts folder, e.g. "C:\L" gives
    ''' "C:\L\TableLayouts\Adressen.xml".
    ''' </summary>
    Private _tablesPath As String = "\TableLayouts\"
    Private _imageListPath As String = "\ImageLists\"

    Private _showTableHeader As Boolean = True

    Private _showRecordTaskbar As Boolean = False
    Private _showSearchMask As Boolean = False
    ''' <summary>
    ''' Starts True and is cleared by CheckShowList for mask layouts or layouts whose ListColumns
    ''' element has no children.
    ''' </summary>
    Private _showList As Boolean = True
    Private _showForms As Boolean = True

    ''' <summary>
    ''' Becomes True only when the layout's Options equal the list-on-top value read in
    ''' CheckFlipLayout.
    ''' </summary>
    Private _isFlip As Boolean = False
    Private _keyStorageRecordCount As Integer = 50

    Private _empty As Boolean = False
    Private _debugMode As Boolean = False

    Private _searchSQL As Boolean = False
    Private _currentLayout As String = String.Empty
    Private _controlCount As Integer = 0

    Private _defaultBackgroundColor As String = "#efefef"
    Private _defaultWhite As String = "white"

    Private _tabstripButtonPostback As Boolean = False

    Private _resetControlsToDefault As Boolean = False

    ''' <summary>
    ''' Set when Page_Load catches an ApplicationException after the error has been shown.
    ''' </summary>
    Dim _close As Boolean = False

    Private _rdbFound As Boolean = False
    Private _alwaysDone As Boolean = False
    Private _write As Boolean = False
    Private _fieldAlready As New List(Of String)
    Private _columnList As New List(Of ListColumn)
    Private _currentColumn As Integer = 0
    Private _listViewWidth As New SortedList(Of Integer, String)
    Private _override As Boolean = False

#End Region

    Public Sub New()
    End Sub

#Region "Events"

    ''' <summary>
    ''' Completes the timing begun in Page_Load; the elapsed value is formatted as a TimeSpan
    ''' string.
    ''' </summary>
    Private Sub generateFramePage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        _timeEnd = DateTime.Now.TimeOfDay
        Dim elapsed As String = _timeEnd.Subtract(_timeStart).ToString

        If _logger.IsDebugEnabled Then
            _logger.DebugFormat("Time required => {0}", elapsed)
        End If

    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        _timeStart = DateTime.Now.TimeOfDay

        Try

            ' Login, session and cache values must be in place before the layout fields such as
            ' _layoutPath are used below.
            CheckLogin()
            ReadInitialSessionValues()
            LoadingCacheValues()

            ' Always initialize isNew value
            If ViewState("isNew") Is Nothing Then
                ViewState("isNew") = "False"
            End If

            Dim layoutFile As String
            Dim configFile As String
            Dim tableLayoutsPath As String = _layoutPath & _tablesPath

            Dim formView As String

            ' Defaults that apply when no layout is requested; XMLtoHtml is only called inside the
            ' layout branch.
            configFile = "Adressen.xml"
            layoutFile = "Adressen_Ansprechpartner"
            formView = "FormControls"

            ' VB Trim turns a missing parameter into an empty string, so an absent "layout" skips
            ' the whole block.
            If Trim(Request.QueryString("layout")) <> "" Then
                _activeLayout = Request.QueryString("layout").ToString.Trim

                configFile = _activeLayout & ".xml"

                Dim fullConfigFile As String = _layoutPath & _tablesPath & configFile

                ' Guards against names such as "..\..\web.config" resolving outside TableLayouts;
                ' such a request throws and is reported through the ApplicationException handler.
                If Not IsInsideFolder(tableLayoutsPath, fullConfigFile) Then
                    Throw New ApplicationException("The requested layout does not exist.")
                End If

                _fullLayoutFile = fullConfigFile

                ' The prefix test uppercases the name, so "searchmask_x" also marks the record as
                ' new.
                If _activeLayout.ToUpper.Trim.StartsWith("SEARCHMASK_") Then
                    ViewState("isNew") = "True"
                End If

                If _activeLayout.ToUpper.Trim.StartsWith("REPORTFILTERMASK_") Then
                    ViewState("isNew") = "True"
                End If

                ' CheckShowList reads _fullLayoutFile, so it must run after that field is assigned
                ' above.
                CheckTableHeader()

                CheckToolbars()

                CheckFlipLayout(fullConfigFile)
                CheckShowForms()
                CheckShowList()

                ' A Workspace value replaces the default layout name passed as the last argument
                ' to XMLtoHtml.
                If Trim(Request.QueryString("Workspace")) <> "" Then
                    layoutFile = Request.QueryString("Workspace").ToString
                    _workspace = layoutFile
                End If

                ' Only the exact trimmed value "ListColumns" selects the list; any other non-empty
                ' view, regardless of case, builds the form.
                If Trim(Request.QueryString("view")) <> "" Then
                    'details der Tabellen laden
                    If Request.QueryString("view").Trim = "ListColumns" Then
                        If _logger.IsDebugEnabled Then _logger.Debug("Creating ListColumns view")

                        XMLtoHtml(fullConfigFile, "ListColumns", _fullConfigFile, layoutFile)

                        _viewLevel = "List"
                    Else
                        If _logger.IsDebugEnabled Then _logger.Debug("Creating FormControls view")
                        formView = "FormControls"
                        ' The form view fills the full height, with its panel positioned
                        ' absolutely.
                        pnlPage.Style.Add("position", "absolute")
                        pnlPage.Style.Add("height", "100%")

                        XMLtoHtml(fullConfigFile, "FormControls", _fullConfigFile, layoutFile)

                        _viewLevel = "Form"
                    End If
                End If
            End If

            ' On the first request only, a stored demo notice is removed from the session.
            If Not Me.Page.IsPostBack Then
                If ReadSession("OSWEBCL_DemoNotice") IsNot Nothing Then
                    WriteSession("OSWEBCL_DemoNotice", Nothing)
                End If
            End If

            'Tenantsmenu bauen, wenn vorhanden
            BuildTenantsMenu()

        Catch ex As ApplicationException
            ' The exception message is shown to the user, so layout errors carry readable text.
            If _logger.IsWarnEnabled Then _logger.Warn("Error while loading page", ex)
            WebSupport.ShowError(ex.Message, Page, True, False)
            _close = True

        Catch ex As Exception
            ' Unexpected errors show only a generic resource string, and details go to the log.
            If _logger.IsErrorEnabled Then _logger.Error("Exception while loading page", ex)
            WebSupport.ShowError(Resources.ErrorString.FatalError, Page, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' GetFullPath resolves ".." segments before the prefix test. The added trailing separator
    ''' stops "C:\L\TableLayoutsX\a.xml" matching the base "C:\L\TableLayouts". The comparison
    ''' ignores case.
    ''' </summary>
    Private Function IsInsideFolder(baseFolder As String, filePath As String) As Boolean
        Dim baseFull As String = System.IO.Path.GetFullPath(baseFolder)
        If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
            baseFull &= System.IO.Path.DirectorySeparatorChar
        End If
        Return System.IO.Path.GetFullPath(filePath).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Failures reading the layout are logged as warnings and leave _isFlip False, so page loading
    ''' continues.
    ''' </summary>
    Private Sub CheckFlipLayout(layoutFile As String)
        Try
            Dim tl As TableLayout = _dataSupport.GetTableLayout(layoutFile)

            If tl.Options = "ORGDATA_TABLELAYOUT_LISTONTOP" Then
                _isFlip = True
            End If

        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while reading tablelayout option", ex)
        End Try
    End Sub

    Private Sub CheckShowForms()

    End Sub

    ''' <summary>
    ''' Mask layouts never show a list. Otherwise the layout file is parsed again to see whether
    ''' /TableLayout/ListColumns has child nodes.
    ''' </summary>
    Private Sub CheckShowList()
        Try
            If _activeLayout.ToUpper.StartsWith("SEARCHMASK_") Then
                _showList = False
                Exit Sub
            End If

            If _activeLayout.ToUpper.StartsWith("REPORTFILTERMASK_") Then
                _showList = False
                Exit Sub
            End If

            Dim doc As New XPathDocument(_fullLayoutFile)
            Dim xml As XPathNavigator = doc.CreateNavigator

            Dim columns As XPathNodeIterator = xml.Select("/TableLayout/ListColumns")

            Dim hasChilds As Boolean = columns.MoveNext

            ' A ListColumns element with no children hides the list; read errors leave _showList
            ' at its current value.
            If columns.Current.HasChildren = False Then
                _showList = False
            End If
        Catch ex As Exception
            If _logger.IsWarnEnabled Then _logger.Warn("Exception while reading list columns of tablelayout", ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
