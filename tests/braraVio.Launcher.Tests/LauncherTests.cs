/*
 * Drives the launcher end to end through its DI entry point. Registry keys are written to simulate
 * COM registrations and Office security settings, and shell scripts stand in for the registered
 * executable and the file opener. Assertions read back exit codes, registry values and the German
 * log text. The constructor writes a logging configuration pointing at a per-test folder and
 * resets IoC; Dispose removes the registrations, the Office subtree, the ActiveX value, the
 * configuration file and the temp folder. Helpers create files, registrations and values and poll
 * for files written by the started processes.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using braraVio.Launcher.Contracts.Launcher.Startup;
using braraVio.Launcher.Contracts.UIInfrastructure.ViewModels;
using braraVio.Launcher.Managers;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Win32;
using Xunit;

// IoC holds one provider for the process, so the tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace braraVio.Launcher.Tests;

/// <summary>
/// Runs the launcher as App.OnStartup does (IoC.Provider → ILauncherApplication.Run), without theme
/// and window, against Mono's registry. Each test logs to its own temp folder.
/// </summary>
public sealed class LauncherTests : IDisposable
{
    /// <summary>
    /// Office version key under which the Word and Excel security values live; Dispose deletes the
    /// whole subtree so each test starts with no Office version present.
    /// </summary>
    private const string Office = @"Software\Microsoft\Office\99.0";
    private const string CommonSecurity = @"Software\Microsoft\Office\Common\Security";

    // Mono hands a shell-executed file to the first xdg-open on PATH (looked up once per process):
    // a recording one stands first, so the tests see which file the launcher opens.
    private static readonly string OpenerDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "braraVio.Launcher.Tests-opener")).FullName;
    /// <summary>
    /// The fake xdg-open appends each path it is given here, one per line.
    /// </summary>
    private static readonly string Opened = Path.Combine(OpenerDir, "opened.txt");

    static LauncherTests()
    {
        // The script appends its first argument to Opened; the single quotes keep the temp path
        // intact for the shell.
        WriteScript(Path.Combine(OpenerDir, "xdg-open"), $"printf '%s\\n' \"$1\" >> '{Opened}'");
        // Prepending puts the recording opener ahead of any real xdg-open.
        Environment.SetEnvironmentVariable("PATH", OpenerDir + ":" + Environment.GetEnvironmentVariable("PATH"));
        // Clears records left by an earlier run, because the script only ever appends.
        File.Delete(Opened);
    }

    /// <summary>
    /// A fresh folder per test instance keeps logs, scripts and touched files apart; Dispose
    /// deletes it recursively.
    /// </summary>
    private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "launcher-" + Guid.NewGuid().ToString("N"))).FullName;
    /// <summary>
    /// A random ProgID and CLSID keep one test's registry entries apart from another's and from
    /// real registrations.
    /// </summary>
    private readonly string _progId = "braraVio.Test." + Guid.NewGuid().ToString("N");
    private readonly string _clsid = Guid.NewGuid().ToString("B").ToUpperInvariant();
    private readonly string _log;
    /// <summary>
    /// The same fixed path is shared by every test, so each constructor overwrites the file and
    /// Dispose deletes it.
    /// </summary>
    private readonly string _config = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Files", "configurations.json");

    public LauncherTests()
    {
        _log = Path.Combine(_dir, "orgLaunch.log");
        // The launcher reads Files\configurations.json beside itself.
        Directory.CreateDirectory(Path.GetDirectoryName(_config));
        // Enables file logging to _log so tests can assert on the log text through the Log
        // property.
        File.WriteAllText(_config,
                          "{ \"Logging\": { \"File\": { \"Enabled\": true, \"Path\": \"" + _log + "\" } } }");
        // Removing DisableAllActiveX gives each test the "not present" starting state that
        // Repair_MissingKeys relies on.
        using (RegistryKey security = Registry.CurrentUser.CreateSubKey(CommonSecurity))
            security.DeleteValue("DisableAllActiveX", false);
        // Reset so Run does not reuse a provider set up with an earlier test's log path.
        IoC.Reset();
    }

    public void Dispose()
    {
        // Reset again so no provider holding this test's log path outlives the test.
        IoC.Reset();
        Registry.ClassesRoot.DeleteSubKeyTree(_progId, false);
        Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\" + _clsid, false);
        Registry.CurrentUser.DeleteSubKeyTree(Office, false);
        using (RegistryKey security = Registry.CurrentUser.CreateSubKey(CommonSecurity))
            security.DeleteValue("DisableAllActiveX", false);
        File.Delete(_config);
        Directory.Delete(_dir, true);
    }

    [Fact]
    public void OpenFile_StartsTheRegisteredExecutableWithTheFile()
    {
        string started = Path.Combine(_dir, "started.txt");
        string app = Path.Combine(_dir, "org data.sh");
        // The fake executable writes each argument on its own line, so WaitForLines yields the
        // exact argument list.
        WriteScript(app, $"printf '%s\\n' \"$@\" > '{started}'");
        // A quoted path containing a space plus a trailing /Automation, like a COM LocalServer32
        // entry; the expected arguments are the file and /readonly, without /Automation.
        Register(localServer32: $"\"{app}\" /Automation");
        string file = Touch("Firma 1.odb");

        Assert.Equal(0, Run(_progId, file, "/readonly"));

        Assert.Equal(new[] { file, "/readonly" }, WaitForLines(started));
    }

    [Fact]
    public void OpenFile_UnquotedRegistrationInAFolderWithASpace_StartsTheExecutable()
    {
        string started = Path.Combine(_dir, "started.txt");
        string app = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "org data")).FullName, "org.exe");
        WriteScript(app, $"printf '%s\\n' \"$@\" > '{started}'");
        // Unquoted path containing a space: the launcher must still find the executable instead of
        // splitting at the space.
        Register(localServer32: app + " /Automation");
        string file = Touch("Firma.odb");

        Assert.Equal(0, Run(_progId, file));

        Assert.Equal(new[] { file }, WaitForLines(started));
    }

    [Fact]
    public void OpenFile_UnknownProgIdOrMissingFile_EndsWithExitCode1()
    {
        string file = Touch("Firma.odb");
        // The log is matched only up to the prefix because the ProgID suffix is random.
        Assert.Equal(1, Run("braraVio.Unknown." + Guid.NewGuid().ToString("N"), file));
        Assert.Contains("Kein Pfad in Registry gefunden für ProgID: braraVio.Unknown.", Log);

        // The registration points at a script that is never written, yet the log must name the
        // missing document.
        Register(localServer32: Path.Combine(_dir, "app.sh"));
        Assert.Equal(1, Run(_progId, Path.Combine(_dir, "missing.odb")));
        Assert.Contains("Datei-Validierung fehlgeschlagen: Die Datei wurde nicht gefunden", Log);
    }

    [Fact]
    public void OpenFile_RegistrationGaps_EndWithApplicationNotFound()
    {
        string file = Touch("Firma.odb");
        // Only the ProgID key, without a CLSID subkey.
        Registry.ClassesRoot.CreateSubKey(_progId).Dispose();
        Assert.Equal(1, Run(_progId, file));
        Assert.Contains("CLSID-Schlüssel nicht gefunden für ProgID: " + _progId, Log);

        // CLSID key present but without LocalServer32.
        Register(localServer32: null);
        Assert.Equal(1, Run(_progId, file));
        Assert.Contains("LocalServer32-Schlüssel nicht gefunden für CLSID: " + _clsid, Log);

        // LocalServer32 names a file that does not exist.
        Register(localServer32: Path.Combine(_dir, "gone.exe"));
        Assert.Equal(1, Run(_progId, file));
        Assert.Contains("Datei existiert nicht: " + Path.Combine(_dir, "gone.exe"), Log);
    }

    [Fact]
    public void Diagnose_SetsWrongOfficeValues_LeavesRightOnes_ReportsEach()
    {
        // Word off (0), Excel already on (1), ActiveX disabled (1): Diagnose should set Word to 1
        // and ActiveX to 0 and leave Excel alone.
        SetValue(Office + @"\Word\Security", "AccessVBOM", 0, RegistryValueKind.DWord);
        SetValue(Office + @"\Excel\Security", "AccessVBOM", 1, RegistryValueKind.DWord);
        SetValue(CommonSecurity, "DisableAllActiveX", 1, RegistryValueKind.DWord);

        Assert.Equal(0, Run("/Diagnose"));

        Assert.Equal(1, GetValue(Office + @"\Word\Security", "AccessVBOM"));
        Assert.Equal(1, GetValue(Office + @"\Excel\Security", "AccessVBOM"));
        Assert.Equal(0, GetValue(CommonSecurity, "DisableAllActiveX"));
        string log = Log;
        Assert.Contains("Task 'Word AccessVBOM Repair': repariert", log);
        Assert.Contains("Task 'Excel AccessVBOM Repair': bereits korrekt", log);
        Assert.Contains("Task 'Office DisableAllActiveX Repair': repariert", log);
        Assert.Contains("Task 'Word TrustedLocation ODB Repair': übersprungen", log);
        Assert.Contains("REGISTRY-DIAGNOSE", log);
        Assert.Contains("Exit-Code: 0", log);
    }

    [Fact]
    public void ShowLog_OpensTheLogFileThisRunWrote()
    {
        // A unique marker passed after /ShowLog must appear in the opened file, proving it is the
        // log this run wrote.
        string marker = Guid.NewGuid().ToString("N");

        Assert.Equal(0, Run("/ShowLog", marker));

        // Last line, because Opened accumulates across the tests of the process.
        string opened = WaitForLines(Opened).Last();
        Assert.Equal(_log, opened);
        Assert.Contains(marker, File.ReadAllText(opened));
    }

    [Fact]
    public void Repair_ValuesOfTheWrongType()
    {
        SetValue(Office + @"\Word\Security", "AccessVBOM", "1", RegistryValueKind.String);
        SetValue(Office + @"\Excel\Security", "AccessVBOM", new byte[] { 1 }, RegistryValueKind.Binary);
        SetValue(CommonSecurity, "DisableAllActiveX", "1", RegistryValueKind.String);

        Assert.Equal(0, Run("/Diagnose"));

        // a text "1" counts as set and stays; other types are rewritten as DWORD
        Assert.Equal("1", GetValue(Office + @"\Word\Security", "AccessVBOM"));
        Assert.Equal(1, GetValue(Office + @"\Excel\Security", "AccessVBOM"));
        Assert.Equal(0, GetValue(CommonSecurity, "DisableAllActiveX"));
    }

    [Fact]
    public void Repair_MissingKeys()
    {
        Assert.Equal(0, Run("/Diagnose"));

        // no Office version: the AccessVBOM repairs are skipped; a missing ActiveX value is set
        Assert.Null(Registry.CurrentUser.OpenSubKey(Office));
        Assert.Contains("Task 'Word AccessVBOM Repair': übersprungen - Keine MS Office-Installation gefunden", Log);
        Assert.Equal(0, GetValue(CommonSecurity, "DisableAllActiveX"));
        Assert.Contains("DisableAllActiveX auf 0 gesetzt (vorher: nicht vorhanden)", Log);
    }

    [Fact]
    public void Repair_OdbFolderBecomesTrustedLocationOnce()
    {
        // Creating the Word key gives the trusted-location task an Office version to work in.
        Registry.CurrentUser.CreateSubKey(Office + @"\Word").Dispose();
        string file = Touch("Firma.odb");

        // The unknown ProgID fails the open, but the run still adds the document's folder as a
        // trusted location; the second run must find it present and add none.
        Run("braraVio.Unknown", file);
        Run("braraVio.Unknown", file);

        using RegistryKey locations = Registry.CurrentUser.OpenSubKey(Office + @"\Word\Security\Trusted Locations");
        // Exactly one location subkey, named Location0 regardless of case.
        Assert.Equal("Location0", Assert.Single(locations.GetSubKeyNames()), ignoreCase: true);
        // The stored path is the folder with a trailing backslash.
        Assert.Equal(_dir + @"\", GetValue(Office + @"\Word\Security\Trusted Locations\Location0", "Path"));
        Assert.Contains("Task 'Word TrustedLocation ODB Repair': bereits korrekt", Log);
    }

    [Fact]
    public void Usage_ShowsTheWindowWithItsCommandsAndText()
    {
        Assert.Equal(0, Run());

        Assert.DoesNotContain("Fehler in Run()", Log);
        // Read from the same provider the run used, so this is the view model the window was shown
        // with.
        IUsageViewModel viewModel = IoC.Provider.GetRequiredService<IUsageViewModel>();
        Assert.Contains("/ShowLog", viewModel.UsageText);
        Assert.Contains(_log, viewModel.UsageText);
    }

    /// <summary>
    /// Returns the launcher's exit code; the provider is fetched on every call, after any reset.
    /// </summary>
    private static int Run(params string[] args)
        => IoC.Provider.GetRequiredService<ILauncherApplication>().Run(args);

    /// <summary>
    /// Reads the whole log on each access, so asserts after a later Run also see the lines it
    /// added.
    /// </summary>
    private string Log => File.ReadAllText(_log);

    private string Touch(string name)
    {
        string path = Path.Combine(_dir, name);
        // The tests only need the document to exist, so it is empty.
        File.WriteAllText(path, "");
        return path;
    }

    private void Register(string localServer32)
    {
        // The ProgID's CLSID default value points at this test's CLSID.
        using (RegistryKey clsid = Registry.ClassesRoot.CreateSubKey(_progId + @"\CLSID"))
            clsid.SetValue(null, _clsid);
        // Deleting the CLSID tree first drops a LocalServer32 left by an earlier Register call, so
        // passing null really leaves it absent.
        Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\" + _clsid, false);
        using RegistryKey server = Registry.ClassesRoot.CreateSubKey(@"CLSID\" + _clsid);
        if (localServer32 is not null)
            using (RegistryKey local = server.CreateSubKey("LocalServer32"))
                local.SetValue(null, localServer32);
    }

    private static void SetValue(string key, string name, object value, RegistryValueKind kind)
    {
        using RegistryKey k = Registry.CurrentUser.CreateSubKey(key);
        k.SetValue(name, value, kind);
    }

    private static object GetValue(string key, string name)
    {
        using RegistryKey k = Registry.CurrentUser.OpenSubKey(key);
        // Null when the key is missing, instead of throwing.
        return k?.GetValue(name);
    }

    private static void WriteScript(string path, string body)
    {
        File.WriteAllText(path, "#!/bin/sh\n" + body + "\n");
        // Makes the script executable and waits so it can be run at once.
        Process.Start("chmod", $"+x \"{path}\"").WaitForExit();
    }

    private static string[] WaitForLines(string path)
    {
        // Polls up to 100 times at 100 ms, about 10 seconds, for the started process to create the
        // file.
        for (int i = 0; i < 100 && !File.Exists(path); i++)
            Thread.Sleep(100);
        // A short extra pause lets the writer finish; a file that never appeared still makes
        // ReadAllLines throw.
        Thread.Sleep(200);
        return File.ReadAllLines(path);
    }
}
