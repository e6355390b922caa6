Option Strict On
Option Explicit On

Imports System

Namespace braraVio.Web.Resources

    '''<summary>
    '''  A strongly-typed resource class for the global resource file App_GlobalResources/Common.resx.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Web.Application.StronglyTypedResourceProxyBuilder", "11.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Common

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources.Common", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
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

        Friend Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DateIsOutOfRangeMessage() As String
            Get
                Return ResourceManager.GetString("DateIsOutOfRangeMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowCalendar() As String
            Get
                Return ResourceManager.GetString("ShowCalendar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowTimeview() As String
            Get
                Return ResourceManager.GetString("ShowTimeview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Today() As String
            Get
                Return ResourceManager.GetString("Today", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
