Imports System.Web
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web.UI.Adapters
Imports System.ServiceModel
Imports System.Linq
Imports System.Web.Script.Serialization
Imports System.IO
Imports Telerik.Web.UI
Imports System.Web.UI.HtmlControls
Imports braraVio.Calendar.Model

Imports braraVio.Interop.DbServer
Imports braraVio.Web
Namespace braraVio.Web

''' <summary>
''' Simple Class for Representation of Visual Studio Controls which
''' will be fillied by data from syvelio
''' </summary>
''' <remarks></remarks>
Public Class FormControl

    ''' <summary>
    ''' A new FormControl starts with no shortcut parsed.
    ''' </summary>
    Private _shortcut As Boolean = False
    ''' <summary>
    ''' Hyperlinks are implemented with shortcuts
    ''' indicates if some sort of parser,lookup etc.
    ''' was parsed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Shortcut() As Boolean
        Get
            Return _shortcut
        End Get
        Set(value As Boolean)
            _shortcut = value
        End Set
    End Property
    Private _lookupValues As String
    ''' <summary>
    ''' Values for Search Results
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LookupValues() As String
        Get
            Return _lookupValues
        End Get
        Set(value As String)
            _lookupValues = value
        End Set
    End Property
    Private _progId As String

    Public Property ProgId() As String
        Get
            Return _progId
        End Get
        Set(value As String)
            _progId = value
        End Set
    End Property
    Private _dynamicParserRequest As String

    Public Property DynamicParserRequest() As String
        Get
            Return _dynamicParserRequest
        End Get
        Set(value As String)
            _dynamicParserRequest = value
        End Set
    End Property

    Private _macroName As String

    Public Property MacroName() As String
        Get
            Return _macroName
        End Get
        Set(value As String)
            _macroName = value
        End Set
    End Property

    Private _text As String
    ''' <summary>
    ''' The Text of the Control (Label)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property
    Private _fontPrq As String

    Public Property FontParserRequest() As String
        Get
            Return _fontPrq
        End Get
        Set(value As String)
            _fontPrq = value
        End Set
    End Property

    Private _flat As Boolean
    ''' <summary>
    ''' Used in Porperties of ComboBox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Flat() As Boolean
        Get
            Return _flat
        End Get
        Set(value As Boolean)
            _flat = value
        End Set
    End Property
    Private _type As String
    ''' <summary>
    ''' to determine which kind of control to create
    ''' if it's a predefined .net control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property
    Private _field As String
    ''' <summary>
    ''' The field to which the control is bound in the database.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Field() As String
        Get
            Return _field
        End Get
        Set(value As String)
            _field = value
        End Set
    End Property

    ''' <summary>
    ''' Zero unless set, which means no digits after the decimal point.
    ''' </summary>
    Private _Decimals As Integer
    ''' <summary>
    ''' how many digits after decimal point
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Decimals() As Integer
        Get
            Return _Decimals
        End Get
        Set(value As Integer)
            _Decimals = value
        End Set
    End Property
    Private _wordWrap As Boolean
    ''' <summary>
    ''' set as property TextMode Multiline for BoundField
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WordWrap() As Boolean
        Get
            Return _wordWrap
        End Get
        Set(value As Boolean)
            _wordWrap = value
        End Set
    End Property
    Private _parserRequest As String
    ''' <summary>
    ''' if the control must be parsed to know value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ParserRequest() As String
        Get
            Return _parserRequest
        End Get
        Set(value As String)
            _parserRequest = value
        End Set
    End Property
    Private _align As String
    ''' <summary>
    ''' For Alignment in Combobox (one of right or center)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Align() As String
        Get
            Return _align
        End Get
        Set(value As String)
            _align = value
        End Set
    End Property
    Private _viewstatePrq As String
    ''' <summary>
    ''' In cse of edit control: value of viewstate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ViewstateParserRequest() As String
        Get
            Return _viewstatePrq
        End Get
        Set(value As String)
            _viewstatePrq = value
        End Set
    End Property
    Private _isDynamicArray As Boolean
    ''' <summary>
    ''' Indicates if the repeater used for display must be treated in a special way
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsDynamicArray() As Boolean
        Get
            Return _isDynamicArray
        End Get
        Set(value As Boolean)
            _isDynamicArray = value
        End Set
    End Property
    Private _properties As New Dictionary(Of String, String)
    ''' <summary>
    ''' Properties of braraVio defined for the control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Properties() As IDictionary(Of String, String)
        Get
            Return _properties
        End Get
        Set(value As IDictionary(Of String, String))
            _properties = value
        End Set
    End Property
    Private _propertiesString As String
    ''' <summary>
    ''' All properties which were not committed by client in overriden form
    ''' for caching purposes...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PropertiesString() As String
        Get
            Return _propertiesString
        End Get
        Set(value As String)
            _propertiesString = value
        End Set
    End Property
    Private _name As String

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Private _tooltipPrq As String

    Public Property TooltipPrq() As String
        Get
            Return _tooltipPrq
        End Get
        Set(value As String)
            _tooltipPrq = value
        End Set
    End Property
    Private _maxLength As Integer

    Public Property MaxLength() As Integer
        Get
            Return _maxLength
        End Get
        Set(value As Integer)
            _maxLength = value
        End Set
    End Property
    Private _imageList As String

    Public Property ImageList() As String
        Get
            Return _imageList
        End Get
        Set(value As String)
            _imageList = value
        End Set
    End Property
    Private _icon As String

    Public Property Icon() As String
        Get
            Return _icon
        End Get
        Set(value As String)
            _icon = value
        End Set
    End Property
    ''' <summary>
    ''' Unit is a structure, so Height, Width, Left and Top read as Unit.Empty until set, never as
    ''' Nothing.
    ''' </summary>
    Private _height As Unit

    Public Property Height() As Unit
        Get
            Return _height
        End Get
        Set(value As Unit)
            _height = value
        End Set
    End Property
    Private _width As Unit

    Public Property Width() As Unit
        Get
            Return _width
        End Get
        Set(value As Unit)
            _width = value
        End Set
    End Property
    Private _left As Unit

    Public Property Left() As Unit
        Get
            Return _left
        End Get
        Set(value As Unit)
            _left = value
        End Set
    End Property
    Private _top As Unit

    Public Property Top() As Unit
        Get
            Return _top
        End Get
        Set(value As Unit)
            _top = value
        End Set
    End Property
    Private _defaultFont As Boolean = True
    ''' <summary>
    ''' To determin if the font is default (false = not default)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefaultFont() As Boolean
        Get
            Return _defaultFont
        End Get
        Set(value As Boolean)
            _defaultFont = value
        End Set
    End Property
    Private _font As New Font

    Public Property Font() As Font
        Get
            Return _font
        End Get
        Set(value As Font)
            _font = value
        End Set
    End Property

End Class

''' <summary>
''' Simple implementation perhaps for being used in dwFieldList control....
''' </summary>
''' <remarks></remarks>
Public Class Message
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Initialize the messag object....
    ''' </summary>
    ''' <param name="id">THe id of a message ...</param>
    ''' <remarks></remarks>
    Public Sub New(id As String)

    End Sub
    Private _subject As String

    ''' <summary>
    ''' The lower-case name is part of the public surface, so renaming it changes every caller and
    ''' any binding by name.
    ''' </summary>
    Public Property subject() As String
        Get
            Return _subject
        End Get
        Set(value As String)
            _subject = value
        End Set
    End Property
End Class

Public Class PageStateAdapter
    Inherits PageAdapter
    ''' <summary>
    ''' Keeps page state in session state instead of the page, so every page using this adapter
    ''' needs session state available.
    ''' </summary>
    Public Overrides Function GetStatePersister() As PageStatePersister
        ' The persister is bound to the page passed in here, so one adapter instance serves only
        ' that page.
        Return New SessionPageStatePersister(Page)
    End Function
End Class

''' <summary>
''' File contains all objects necessary for supporting the releasing of the MegaByte Control
''' and cast of a windows form in an html one
''' </summary>
''' <remarks></remarks>
Public Class WebSupport
    ''' <summary>
    ''' The Logger for this Class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(WebSupport))
    ''' <summary>
    ''' write Session in a locked thing ;-)
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub WriteSession(key As String, value As Object)
        ' Must run on a request thread with session state enabled, because SyncLock on a Nothing
        ' session throws. The lock only excludes callers that also lock this same session object.
        SyncLock (HttpContext.Current.Session)
            HttpContext.Current.Session(key) = value
        End SyncLock
    End Sub
    ''' <summary>
    ''' Read the Value from Session in a locked manner ;-)
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReadSession(key As String) As Object
        Dim value As Object = Nothing
        ' Uses the same lock as WriteSession, so a read never overlaps a locked write to the same
        ' session. Returns Nothing when the key was never written.
        SyncLock (HttpContext.Current.Session)
            value = HttpContext.Current.Session(key)
        End SyncLock
        Return value
    End Function

    ''' <summary>
    ''' Loads an XmlDocument from an XmlFile and use the cache if possible
    ''' Saving the File to Cache if it is not already there
    ''' </summary>
    ''' <param name="file"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoadXmlDocumentFromFile([file] As String) As XmlDocument
        ' The level check skips building the debug message when debug logging is off.
        If (_logger.IsDebugEnabled()) Then
            _logger.DebugFormat("Reading xml file from cache: {0}", [file])
        End If
        ' The file path itself is the cache key. Anything else cached under that path that is not
        ' an XmlDocument makes this DirectCast throw.
        Dim doc As XmlDocument = DirectCast(WebSupport.GetFromCache([file]), XmlDocument)
        If doc Is Nothing Then
            If (_logger.IsDebugEnabled()) Then
                _logger.DebugFormat("Document not in cache. Loading and adding xml file to cache: {0}", [file])
            End If
            doc = New XmlDocument()
            ' Throws on a missing file or malformed XML. Nothing is cached in that case, so the
            ' next call tries the file again.
            doc.Load([file])
            ' The cached instance is returned to every later caller until it is evicted, so edits
            ' to it are seen by other requests. The dependency on the same file evicts the entry
            ' when the file changes.
            WebSupport.AddToCache([file], doc, [file])
        End If
        Return doc
    End Function
    ''' <summary>
    ''' Aim to fetch an Object from the ASP.Net Cache
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFromCache(key As String) As Object
        ' Returns Nothing when the key is absent or the entry was evicted.
        Return HttpContext.Current.Cache(key)
    End Function
    ''' <summary>
    ''' Aim to save an Object to ASP.NET Cache
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="val"></param>
    ''' <param name="depFile"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddToCache([key] As String, val As Object, depFile As String)
        ' The dependency watches depFile, and a change to that file removes the entry from the
        ' cache.
        Dim cDep As New Caching.CacheDependency(depFile)
        ' Insert replaces any entry already stored under the key. Two requests that both missed
        ' the cache therefore just leave the later document in place.
        HttpContext.Current.Cache.Insert(key, val, cDep)
    End Sub
    ''' <summary>
    ''' Wrapper to get the DBObject out of session state
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBraravioDatabaseObject() As Database
        Dim db As Database
        SyncLock (HttpContext.Current.Session)
            ' Returns Nothing when "mDatabase" was never stored. The cast throws if another type
            ' sits under that key.
            db = DirectCast(HttpContext.Current.Session("mDatabase"), Database)
        End SyncLock
        Return db
    End Function
    ''' <summary>
    ''' Wrapper to get the ServernObj out of session state
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBraravioServerObject() As Object
        Dim srv As Object
        SyncLock (HttpContext.Current.Session)
            ' Returns Nothing when "mServer" was never stored.
            srv = HttpContext.Current.Session("mServer")
        End SyncLock
        Return srv
    End Function


    ''' <summary>
    ''' Method to instantly show an error to the client
    ''' </summary>
    ''' <param name="message">The errormessage to display</param>
    ''' <remarks></remarks>
    Public Shared Sub ShowError(message As String, page As Page, Optional redirectToLogin As Boolean = False, Optional closeWindow As Boolean = False)
        Try
            If (_logger.IsDebugEnabled()) Then
                _logger.DebugFormat("Displaying error message to client => {0}", message)
            End If

            Dim js As String
            Dim serializer As New JavaScriptSerializer()
            ' Turns the message into a quoted JavaScript string literal, so quotes and line breaks
            ' cannot end the script early. For example, He said "hi" becomes "He said \"hi\"". A
            ' Nothing message becomes null, and the alert shows null.
            message = serializer.Serialize(message)

            js = "alert(" & message & ");"

            If redirectToLogin Then
                ' The path is relative, so login.aspx resolves against the current page's folder.
                ' Assigning to top replaces the whole frameset, not just this frame.
                js += "top.location.href='login.aspx';"
            End If

            If closeWindow Then
                ' Runs after the alert, so the user sees the message before the window closes.
                js += "window.close();"
            End If


            ' Registering through ScriptManager lets the script run on partial postbacks as well.
            ' The type and key pair is fixed, so a second call for the same page in one request is
            ' ignored and only the first message is shown.
            ScriptManager.RegisterClientScriptBlock(page, GetType(String), "alertError", js, True)
        Catch exception As Exception
            If (_logger.IsErrorEnabled()) Then
                _logger.Error("Exception while displaying error message to client", exception)
            End If
        End Try

    End Sub

End Class




End Namespace
