''' <summary>
''' Stops the settings reload timer when the process or the application domain ends.
''' </summary>
Friend Module modEventLoggerDestructor
    Friend Sub Init()
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf OnExit
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf OnExit
    End Sub

    Private Sub OnExit(ByVal sender As Object, ByVal e As EventArgs)
        modEventLogger.Destroy()
    End Sub
End Module
