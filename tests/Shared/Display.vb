''' <summary>
''' The X display that Mono's Windows Forms draws on: the one in DISPLAY (xvfb-run), else an Xvfb that
''' this fixture starts on a free display number (which Xvfb reports once it is ready) and stops afterwards;
''' -noreset, because the Xvfb that start beside it probe its socket, and a reset would drop the first connection.
''' Linked into the Visual Basic test projects that draw WinForms controls.
''' </summary>
Public NotInheritable Class Display
    Implements IDisposable

    Private ReadOnly _xvfb As Process

    Public Sub New()
        If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Return
        _xvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1280x1024x24 -nolisten tcp -noreset") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Environment.SetEnvironmentVariable("DISPLAY", ":" & _xvfb.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _xvfb Is Nothing Then Return
        ' SIGTERM, so that Xvfb removes its lock file.
        Process.Start("kill", _xvfb.Id.ToString()).WaitForExit()
        _xvfb.WaitForExit()
    End Sub
End Class
