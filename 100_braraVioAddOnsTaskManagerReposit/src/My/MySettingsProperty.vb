' My.Settings: the module that the settings designer file (MySettings.Designer.vb) ends with and that
' is missing there; AutoSaveSettings saves through it.
Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.braraVio.AddOns.TaskManager.Repository.My.MySettings
            Get
                Return Global.braraVio.AddOns.TaskManager.Repository.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
