Namespace My.Resources

    'The texts of the window: status line, notices and messages.
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class Strings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("braraVio.Web.Konfigurationstool.Gui1.Strings", GetType(Strings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property noticeStart() As String
            Get
                Return ResourceManager.GetString("noticeStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property noticeError() As String
            Get
                Return ResourceManager.GetString("noticeError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property noticeDone() As String
            Get
                Return ResourceManager.GetString("noticeDone", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property txtOutputError() As String
            Get
                Return ResourceManager.GetString("txtOutputError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property txtDatabaseNameError() As String
            Get
                Return ResourceManager.GetString("txtDatabaseNameError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property odbBrowseTitle() As String
            Get
                Return ResourceManager.GetString("odbBrowseTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property folderBrowserDescription() As String
            Get
                Return ResourceManager.GetString("folderBrowserDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property formLoad() As String
            Get
                Return ResourceManager.GetString("formLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnGo() As String
            Get
                Return ResourceManager.GetString("btnGo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnGoStatus() As String
            Get
                Return ResourceManager.GetString("btnGoStatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ddlMailEnter() As String
            Get
                Return ResourceManager.GetString("ddlMailEnter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property txtDatabaseNameEnter() As String
            Get
                Return ResourceManager.GetString("txtDatabaseNameEnter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property txtOutputEnter() As String
            Get
                Return ResourceManager.GetString("txtOutputEnter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdGenericMouseOver() As String
            Get
                Return ResourceManager.GetString("rdGenericMouseOver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdStaticMouseOver() As String
            Get
                Return ResourceManager.GetString("rdStaticMouseOver", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
