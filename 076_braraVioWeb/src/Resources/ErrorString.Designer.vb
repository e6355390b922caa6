Option Strict On
Option Explicit On

Imports System

Namespace braraVio.Web.Resources

    '''<summary>
    '''  A strongly-typed resource class for the global resource file App_GlobalResources/ErrorString.resx.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Web.Application.StronglyTypedResourceProxyBuilder", "11.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class ErrorString

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources.ErrorString", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property BraraVioErrorCode() As String
            Get
                Return ResourceManager.GetString("BraraVioErrorCode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotLoadOrgDbServer() As String
            Get
                Return ResourceManager.GetString("CanNotLoadOrgDbServer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfigXmlNoDatabasePath() As String
            Get
                Return ResourceManager.GetString("ConfigXmlNoDatabasePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfigXmlNotFound() As String
            Get
                Return ResourceManager.GetString("ConfigXmlNotFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabaseTemplateDirectoryNotFound() As String
            Get
                Return ResourceManager.GetString("DatabaseTemplateDirectoryNotFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentEmptyUrl() As String
            Get
                Return ResourceManager.GetString("DocumentEmptyUrl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmptyVorgangName() As String
            Get
                Return ResourceManager.GetString("EmptyVorgangName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorEmail() As String
            Get
                Return ResourceManager.GetString("ErrorEmail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FatalError() As String
            Get
                Return ResourceManager.GetString("FatalError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidControlProperty() As String
            Get
                Return ResourceManager.GetString("InvalidControlProperty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsDemoLicense() As String
            Get
                Return ResourceManager.GetString("IsDemoLicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutConfigurationFileNotFound() As String
            Get
                Return ResourceManager.GetString("LayoutConfigurationFileNotFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceError() As String
            Get
                Return ResourceManager.GetString("LicenceError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceExpired() As String
            Get
                Return ResourceManager.GetString("LicenceExpired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceMessage() As String
            Get
                Return ResourceManager.GetString("LicenceMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceNotForYou() As String
            Get
                Return ResourceManager.GetString("LicenceNotForYou", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceNotFound() As String
            Get
                Return ResourceManager.GetString("LicenceNotFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceWrongNumber() As String
            Get
                Return ResourceManager.GetString("LicenceWrongNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LicenceWrongVersion() As String
            Get
                Return ResourceManager.GetString("LicenceWrongVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoDatabaseSelected() As String
            Get
                Return ResourceManager.GetString("NoDatabaseSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoDatabaseTemplates() As String
            Get
                Return ResourceManager.GetString("NoDatabaseTemplates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoDetailRecords() As String
            Get
                Return ResourceManager.GetString("NoDetailRecords", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoFieldSelected() As String
            Get
                Return ResourceManager.GetString("NoFieldSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoPermission() As String
            Get
                Return ResourceManager.GetString("NoPermission", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoRecordSelected() As String
            Get
                Return ResourceManager.GetString("NoRecordSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoTableSelected() As String
            Get
                Return ResourceManager.GetString("NoTableSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoUsername() As String
            Get
                Return ResourceManager.GetString("NoUsername", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecordHasNoDocument() As String
            Get
                Return ResourceManager.GetString("RecordHasNoDocument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecordNotFound() As String
            Get
                Return ResourceManager.GetString("RecordNotFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnknownBraraVioErrorCode() As String
            Get
                Return ResourceManager.GetString("UnknownBraraVioErrorCode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserNotLoggedIn() As String
            Get
                Return ResourceManager.GetString("UserNotLoggedIn", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
