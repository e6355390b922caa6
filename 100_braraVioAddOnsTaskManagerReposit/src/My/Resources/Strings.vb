' My.Resources.Strings: the repository's messages (Strings.resx beside this file), which its
' project named but did not hold.
Namespace My.Resources
    Friend Module Strings
        ''' <summary>
        ''' Holds the resource manager once it is first created; it starts as Nothing.
        ''' </summary>
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                ' The manager is built on the first read and reused after that. It looks for the
                ' resource set "braraVio.AddOns.TaskManager.Repository.Strings" in this assembly,
                ' so that name must match the embedded resource. If it does not match, GetString
                ' throws MissingManifestResourceException.
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("braraVio.AddOns.TaskManager.Repository.Strings", GetType(Strings).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        ''' <summary>
        ''' Each property below looks up the resource that has its own name, for the current UI
        ''' culture. GetString returns Nothing when that name is not in the resources, so callers
        ''' can get Nothing rather than an error.
        ''' </summary>
        Friend ReadOnly Property TemplateName_NoTemplate As String
            Get
                Return ResourceManager.GetString("TemplateName_NoTemplate")
            End Get
        End Property

        Friend ReadOnly Property ErrFailedToCreateDataLink As String
            Get
                Return ResourceManager.GetString("ErrFailedToCreateDataLink")
            End Get
        End Property

        Friend ReadOnly Property ErrCannotDisplayEmptyLink As String
            Get
                Return ResourceManager.GetString("ErrCannotDisplayEmptyLink")
            End Get
        End Property

        Friend ReadOnly Property WarnTablePermissionFailed As String
            Get
                Return ResourceManager.GetString("WarnTablePermissionFailed")
            End Get
        End Property

        Friend ReadOnly Property ErrCannotAccessIndexID As String
            Get
                Return ResourceManager.GetString("ErrCannotAccessIndexID")
            End Get
        End Property

        Friend ReadOnly Property ErrCannotFindRecordId As String
            Get
                Return ResourceManager.GetString("ErrCannotFindRecordId")
            End Get
        End Property

        Friend ReadOnly Property ErrIllegalFieldValue As String
            Get
                Return ResourceManager.GetString("ErrIllegalFieldValue")
            End Get
        End Property
    End Module
End Namespace
