Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows.Forms
Imports braraVio.Interop.DbServer
Imports Xunit

''' <summary>
''' The CRM calls DirectScanApplication with a document field of its current record; the scan
''' window opens, the user scans from the stand-in scanner (a folder of page images) and files the
''' document, which lands in the record's document field.
''' </summary>
Public Class DirectScanApplicationTests
    Implements IClassFixture(Of Display)

    ''' <summary>
    ''' Each test instance works in a temp folder of its own, holding the database copy and the
    ''' scanner folder; the tests delete it at the end.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "directscan-" & Guid.NewGuid().ToString("N"))

    ' The add-on's window lives on a thread of its own, as in the CRM's user interface thread.
    Private Shared Sub OnUiThread(test As Action)
        ' An exception on the window's thread is kept here and thrown again on the test thread
        ' after Join, so a failed assert fails the test.
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     Try
                                         test()
                                     Catch e As Exception
                                         failure = e
                                     End Try
                                 End Sub)
        ' Windows Forms windows and COM objects need a single-threaded apartment.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ' Three minutes bound a window that never closes; the thread is then left running and the
        ' test fails with a TimeoutException.
        If Not thread.Join(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("The scan window did not finish.")
        ' ExceptionDispatchInfo rethrows with the stack trace of the original failure.
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Function OpenDatabase() As Database
        Directory.CreateDirectory(Path.Combine(_folder, "scanner"))
        File.Copy("crm.odb", Path.Combine(_folder, "crm.odb"))
        ' The scan source reads its pages from the folder this environment variable names.
        Environment.SetEnvironmentVariable("GDPICTURE_TWAIN_SOURCE", Path.Combine(_folder, "scanner"))
        ' The scan control puts its folder on the Windows search path "Path", which Windows always has.
        Environment.SetEnvironmentVariable("Path", Environment.GetEnvironmentVariable("PATH"))
        Return New ServerClass().Open(Path.Combine(_folder, "crm.odb"), "ADMIN", "secret")
    End Function

    Private Sub PageInScanner(text As String)
        ' One white 400x300 page with the text on it; it is always saved as 1.png, so each call
        ' replaces the single page.
        Using bitmap As New Bitmap(400, 300)
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.Clear(Color.White)
                g.DrawString(text, New Font(FontFamily.GenericSansSerif, 28), Brushes.Black, 20, 20)
            End Using
            bitmap.Save(Path.Combine(_folder, "scanner", "1.png"), Imaging.ImageFormat.Png)
        End Using
    End Sub

    Private Shared Sub Press(control As Object, name As String)
        ' Takes the private field of the named control, as the user's click reaches the visible
        ' item; a wrong name gives Nothing from GetField and so a NullReferenceException.
        Dim item As Object = control.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(control)
        ' PerformButtonClick clicks the button part of a split button, where PerformClick would
        ' not run its button action.
        If TypeOf item Is ToolStripSplitButton Then DirectCast(item, ToolStripSplitButton).PerformButtonClick() Else DirectCast(item, ToolStripItem).PerformClick()
        ' DoEvents handles the messages the click queued before the next press.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub TheScanIsStoredInTheRecordItWasStartedFrom()
        OnUiThread(Sub()
                       Dim db As Database = OpenDatabase()
                       PageInScanner("Invoice 4711")
                       Dim table As Table = db.Tables("Address")
                       ' The add-on is started on record a1, so the scan must end up there even
                       ' after the table moves on.
                       table.FindOid("a1")
                       Dim addOn As New DirectScanApplication()

                       ' The call returns True once the window is open; it does not wait for the
                       ' scan.
                       Assert.True(addOn.ScanDocumentAndSaveToDatabase("", table.Fields("Scan")))
                       Dim window As ScanForm = addOn.scanForm
                       Application.DoEvents()
                       ' The cfg file holds the window's state: "active=True" while it is open,
                       ' "inactive=False" after it closed.
                       Assert.Equal("active=True", File.ReadAllText(addOn.GetCfgFilename()))

                       ' Meanwhile the user has moved on to the next record.
                       table.FindOid("a2")
                       ' Scan, then PDF as the format, then file with the split button, in the
                       ' order a user clicks them.
                       Press(window.ScanUserControl1, "btnScan")
                       Press(window.ScanUserControl1, "bildPDFToolStripMenuItem")
                       Press(window.ScanUserControl1, "btnAblageSplit")

                       ' Filing closes and disposes the window.
                       Assert.True(window.IsDisposed)
                       Assert.Equal("inactive=False", File.ReadAllText(addOn.GetCfgFilename()))
                       ' The table stays on a2 and a2's Scan field is empty, so the document went
                       ' to a1, the record the scan was started on.
                       Assert.Equal("a2", table.RecordOid)
                       Assert.Null(table.Fields("Scan").Document)
                       table.FindOid("a1")
                       Dim stored As Document = table.Fields("Scan").Document
                       Assert.NotNull(stored)
                       Dim copy As String = Path.Combine(_folder, "stored.pdf")
                       stored.SaveAs(copy)
                       ' "%PDF" is the header every PDF file begins with.
                       Assert.StartsWith("%PDF", File.ReadAllText(copy).Substring(0, 4))
                       db.Close()
                   End Sub)
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub FilingAndEndingLeavesTheClientRunning()
        ' Opening once only sets up the folder, the copy and the environment; it is closed at once
        ' because the host opens the file itself.
        OpenDatabase().Close()
        PageInScanner("Invoice 4711")
        ' The CRM client's part: the host runs the add-on and, once its window has closed, goes on with its message loop.
        Dim host As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmHost.exe")
        ' The host calls ScanDocumentAndSaveToDatabase with an empty first argument and the
        ' Address table's Scan field, presses the three buttons in order and runs its message loop
        ' 5 seconds more; any non-zero exit code fails the test with the host's error output.
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ADMIN secret braraVio.AddOns.Dms.DirectScan.Integration.DirectScanApplication ScanDocumentAndSaveToDatabase """" @field:Address.Scan + @press btnScan + @press bildPDFToolStripMenuItem + @press btnAblageSplit + @idle 5", host, Path.Combine(_folder, "crm.odb"))) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using client As Process = Process.Start(start)
            ' Standard error is read to its end before WaitForExit, so a full pipe cannot block
            ' the host.
            Dim errors As String = client.StandardError.ReadToEnd()
            client.WaitForExit()
            Assert.True(client.ExitCode = 0, errors)
        End Using
        ' A fresh open after the host has exited shows what it stored in the file.
        Dim db As Database = New ServerClass().Open(Path.Combine(_folder, "crm.odb"), "ADMIN", "secret")
        Assert.NotNull(db.Tables("Address").Fields("Scan").Document)
        db.Close()
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowWithoutAScanLeavesTheDocumentFieldEmpty()
        OnUiThread(Sub()
                       Dim db As Database = OpenDatabase()
                       Dim table As Table = db.Tables("Address")
                       table.FindOid("a1")
                       Dim addOn As New DirectScanApplication()
                       addOn.ScanDocumentAndSaveToDatabase("", table.Fields("Scan"))
                       Dim window As ScanForm = addOn.scanForm
                       Application.DoEvents()

                       ' Closing the window without a scan must still set the cfg file to inactive
                       ' and leave the field empty.
                       window.Close()
                       Application.DoEvents()

                       Assert.Equal("inactive=False", File.ReadAllText(addOn.GetCfgFilename()))
                       Assert.Null(table.Fields("Scan").Document)
                       db.Close()
                   End Sub)
        Directory.Delete(_folder, True)
    End Sub
End Class
