Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports braraVio.Interop.DbServer
Imports braraVio.Phone
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The telephony client as the CRM starts it: one Application (the first one becomes the program's
''' myApp) on a copy of the stand-in database crm-phone.odb, its window shown, which opens the line
''' of the user's settings. UseDatabase first asks the licence (IsDbVersionOK: a server of version
''' 4.0 needs the feature OP41, and the licence server refuses); the fixture begins behind it.
''' Windows Forms draws on the X display in DISPLAY, else on an Xvfb that the fixture starts and
''' that ends after this process.
''' </summary>
Public NotInheritable Class PhoneFixture
    Implements IDisposable

    Friend ReadOnly DbFile As String = Path.Combine(Path.GetTempPath(), "crm-phone-" & Guid.NewGuid.ToString("N") & ".odb")
    Friend ReadOnly Db As Database
    Friend ReadOnly App As Application

    Public Sub New()
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            ' The display lives as long as this process: windows of the program may still be drawn
            ' while the test host ends. Xvfb takes a free display number and reports it once it is
            ' ready; -noreset, because the Xvfb that start beside it probe its socket.
            Dim oShell As Process = Process.Start(New ProcessStartInfo("sh", "-c ""Xvfb -displayfd 1 -screen 0 1024x768x24 -nolisten tcp -noreset 2>/dev/null & x=$!; (while kill -0 " & Process.GetCurrentProcess().Id & "; do sleep 1; done; kill $x) >/dev/null 2>&1 &""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim sDisplay As String = oShell.StandardOutput.ReadLine()
            Environment.SetEnvironmentVariable("DISPLAY", ":" & sDisplay)
        End If
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(PhoneFixture).Assembly.Location), "crm-phone.odb"), DbFile)
        Db = New Database
        Db.Open(DbFile, "ADMIN", "secret")
        ' The user's settings are kept in the database (the flag in the registry's TypeD): the
        ' user's line "SolsaNor line 1" and the location, country 49 and area 89.
        Registry.CurrentUser.CreateSubKey(clsRegistry.PHONE_REG_KEY_D).SetValue("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1")
        App = New Application()
        UseDatabase(App, Db)
        App.Visible = True
    End Sub

    ''' <summary>
    ''' What Application.UseDatabase does behind its licence check (clsDbSql.InitDB after IsDbVersionOK):
    ''' the CRM's session is the data session, and the phone opens a session of its own on it.
    ''' </summary>
    Friend Shared Sub UseDatabase(ByVal oApp As Application, ByVal oDb As Database)
        Dim nFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(clsDbSql).GetProperty("mDatabaseOrgDataSession", nFlags).SetValue(oApp.oDatabase, oDb)
        GetType(clsDbSql).GetProperty("mDatabase", nFlags).SetValue(oApp.oDatabase, New Server().NewDatabaseSession(oDb, OrgDbNewSessionEnum.ORGDBNEWSESSION_NONE))
    End Sub

    ''' <summary>The journal entry of the last call, once the caller search has named it (or after 10 s).</summary>
    Friend Function LastCallNamed() As TheCall
        Dim oCall As TheCall = App.Calls.Item(App.Calls.Count)
        For i As Integer = 1 To 100
            If oCall.CallerName <> "" Then Exit For
            Thread.Sleep(100)
        Next
        Return oCall
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        App.SaveBeforeClose()
        File.Delete(DbFile)
    End Sub

End Class

<CollectionDefinition("Phone")>
Public Class PhoneCollection
    Implements ICollectionFixture(Of PhoneFixture)
End Class
