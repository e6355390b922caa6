Imports System.Diagnostics
Imports System.IO
Imports System.Threading

''' <summary>
''' The X display that Mono's Windows Forms draws on: the one in DISPLAY (xvfb-run), else an Xvfb
''' that this fixture starts on a free display number and stops afterwards.
''' </summary>
Public NotInheritable Class Display
    Implements IDisposable

    Private ReadOnly _xvfb As Process

    Public Sub New()
        If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Return
        Dim number As Integer = 120
        While File.Exists("/tmp/.X" & number & "-lock")
            number += 1
        End While
        _xvfb = Process.Start(New ProcessStartInfo("Xvfb", ":" & number & " -screen 0 1280x1024x24 -nolisten tcp") With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            If File.Exists("/tmp/.X11-unix/X" & number) Then Exit For
            Thread.Sleep(100)
        Next
        Environment.SetEnvironmentVariable("DISPLAY", ":" & number)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _xvfb Is Nothing Then Return
        Process.Start("kill", _xvfb.Id.ToString()).WaitForExit()
        _xvfb.WaitForExit()
    End Sub
End Class
