Namespace braraVio.Web

    ''' <summary>
    ''' The user messages of the global resource file App_GlobalResources/UserMessages.resx, looked up
    ''' by their name (e.g. DLG_NO_USER).
    ''' </summary>
    Friend NotInheritable Class UserMessages

        Private Shared _resourceManager As Global.System.Resources.ResourceManager

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal name As String) As String
            If _resourceManager Is Nothing Then
                _resourceManager = New Global.System.Resources.ResourceManager("Resources.UserMessages", Global.System.Reflection.Assembly.Load("App_GlobalResources"))
            End If
            Return _resourceManager.GetString(name)
        End Function

    End Class
End Namespace
