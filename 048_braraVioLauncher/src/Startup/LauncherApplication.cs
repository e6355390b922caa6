using Microsoft.Extensions.Logging;

using Microsoft.Win32;

using braraVio.Launcher.Contracts.Launcher.Startup;
using braraVio.Launcher.Contracts.Launcher.Views;
using braraVio.Launcher.Contracts.Services.AppEvent;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Launcher.Contracts.Services.SystemIO;
using braraVio.Launcher.Contracts.Services.UI;
using braraVio.Launcher.Contracts.UIInfrastructure.ViewModels;
using braraVio.Launcher.Shared.Extensions;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Shared.Extensions;

using System.Diagnostics;
using System.IO;
using System.Linq;

using MsgBox= System.Windows.MessageBox;
using MsgButtons= System.Windows.MessageBoxButton;
using MsgResult= System.Windows.MessageBoxResult;
using MsgImage= System.Windows.MessageBoxImage;

namespace braraVio.Launcher.Startup;

/// <summary>
/// Represents the launcher application that initializes and manages application services, file state, and startup
/// parameters.
/// </summary>
/// <remarks>LauncherApplication coordinates the startup process, including logging, service injection, and file
/// state validation. It is typically constructed with required services and provides a method to control the
/// application lifecycle.</remarks>
/// <param name="logger">Defines the log instance for the owning type</param>
/// <param name="userNotificator">Defines the user notifier service</param>
/// <param name="diagnosticsNotificator">Defines the diagnostics service</param>
/// <param name="registryRepairService">Defines the registry repair service</param>
/// <param name="winProcess">Defines the Windows Process</param>
/// <param name="fileStore">Defines the file state service</param>
/// <param name="logFileOptions">Defines the logging file option service</param>
/// <param name="usageView">Defines the usage view</param>
/// <param name="usageViewModel">Defines the usage view model</param>
// Aufruf im Windows-Explorer:
//   orgLaunch.exe "ProgID" "fullpath/filename.ext" [Optional parametres]
//   orgLaunch.exe "/ShowLog" -> Anzeige log-File
//   orgLaunch.exe "/Diagnose" -> Diagnose
//
// From a batch script:
//   orgLaunch.exe "AXDocument" "C:\\MyFiles\\Test.pdf"
public class LauncherApplication(ILogger<ILauncherApplication> logger,
                                 IUserNotificator              userNotificator,
                                 IDiagnosticsNotificator       diagnosticsNotificator,
                                 IRegistryRepairService        registryRepairService,
                                 IWinProcess                   winProcess,
                                 IFileStore                    fileStore,
                                 ILogFileOptions               logFileOptions,
                                 IUsageView                    usageView,
                                 IUsageViewModel               usageViewModel) : ILauncherApplication
{
    /// <summary>Runs the class <see cref="LauncherApplication"/></summary>
    /// <param name="args">The command ling arguments</param>
    public int Run(string[] args) {
        try {
            logger.LogInfo("=== orgLauncher gestartet ===");

            logger.LogInfo("Kommandozeile: " + Environment.CommandLine);
            logger.LogInfo("Argumente: " + string.Join(" | ", args));
            logger.LogInfo("Arbeitsverzeichnis: " + Environment.CurrentDirectory);
            logger.LogInfo($"Logging aktiviert: {logFileOptions.Enabled}");

            // Only the second argument is handed to the repair step; it is null when fewer than
            // two arguments are given, including for /ShowLog and /Diagnose.
            string? fileStoreArg = args.Length >= 2 ? args[1] : null;
            // Repairs run before the switch, so they happen for every mode, including log display
            // and diagnostics.
            registryRepairService.RunAll(fileStoreArg);

            switch (args.Length) {
                // Switches are matched case-insensitively and only in the first position; any
                // other first argument is treated as a ProgID.
                case > 0 when args[0].Equals("/ShowLog", StringComparison.OrdinalIgnoreCase): {
                        // /ShowLog
                        logger.LogInfo("Log-Datei anzeigen angefordert");
                        // The result of the start call is ignored, so /ShowLog always returns 0
                        // even if the log cannot be opened.
                        _ = winProcess.Start(logFileOptions.Path);
                        return 0;
                    }

                case > 0 when args[0].Equals("/Diagnose", StringComparison.OrdinalIgnoreCase): {
                        logger.LogInfo("Diagnose angefordert");
                        // /Diagnose
                        diagnosticsNotificator.ShowReport();
                        // Diagnostics always ends the session with code 0.
                        string sessionMsg = 0.EndSession();
                        logger.LogInfo(sessionMsg);
                        return 0;
                    }

                default: {
                        int exitCode = RunApp(args);
                        logger.LogInfo($"Anwendung beendet mit Exit-Code: {exitCode}");

                        string sessionMsg = exitCode.EndSession();
                        logger.LogInfo(sessionMsg);

                        return exitCode;
                    }
            }
        }
        catch (Exception e) {
            logger.LogException("Unbehandelter Fehler in Main()", e);
            string sessionMsg = (-1).EndSession();
            logger.LogInfo(sessionMsg);

            userNotificator.GeneralError("Programmstart", e);
            return -1;
        }
    }

    /// <summary>Validates the arguments and launches the target application.</summary>
    private int RunApp(string[] args) {
        logger.LogInfo("RunApp() gestartet");

        try {
            // Check minimum arguments
            if (args.Length < 2) {
                logger.LogInfo("Zu wenig Argumente für Datei-Start (erwartet: ProgID + Datei)");
                ShowUsage();
                return 0;
            }

            string progId = args[0];
            string fileName = args[1];
            // Everything after the file path is passed on to the target unchanged; with exactly
            // two arguments this is an empty array.
            string[] additionalArgs = args.Skip(2)
                                          .ToArray();

            logger.LogInfo("ProgID: " + progId);
            logger.LogInfo("Dateiname: " + fileName);
            logger.LogInfo($"Zusätzliche Argumente: {string.Join(" | ", additionalArgs)}");

            // Check file existence via IFileStore
            if (fileStore.Exists(fileName, out string? fileError))
                return LaunchApplication(progId, fileName, additionalArgs);

            // A failed file check stops before the registry is read, so no ProgID lookup happens
            // for missing files.
            logger.LogInfo("Datei-Validierung fehlgeschlagen: " + fileError);
            MsgBox.Show(fileError, "braraVio Launcher", MsgButtons.OK, MsgImage.Error);
            return 1;
        }
        catch (Exception ex) {
            logger.LogException("Fehler in Run()", ex);

            userNotificator.GeneralError("Ausführung", ex);
            return 1;
        }
    }

    /// <summary>Launches the real application with retry</summary>
    private int LaunchApplication(string progId,
                                  string fileName,
                                  string[] additionalArgs) {

        logger.LogInfo("LaunchApplication() - ProgID: " + progId + ", Datei: " + fileName);

        int attempts = 0;
        // Each declined prompt returns at once; only a retry answer counts as an attempt, so the
        // user sees at most three prompts before the final error box.
        const int maxAttempts = 3;
        // Result of the retry prompt that requests another attempt
        const MsgResult retryResult = (MsgResult)4;
        string? executablePath = null;

        while (attempts < maxAttempts) {
            try {
                // Get executable path from registry
                logger.LogInfo("Ermittle Pfad aus Registry...");
                // The registry is read again on every pass, so a registration repaired while the
                // prompt is open is picked up on the next attempt.
                executablePath = GetExecutablePath(progId);
                if (string.IsNullOrEmpty(executablePath)) {
                    logger.LogInfo("Kein Pfad in Registry gefunden für ProgID: " + progId);

                    // Retry or abort?
                    if (userNotificator.ApplicationNotFound(progId, null) != retryResult)
                        return 1;

                    attempts++;
                    logger.LogInfo($"Retry {attempts}/{maxAttempts}");
                    continue;
                }

                logger.LogInfo("Gefundener Pfad: " + executablePath);

                // Check if the file exists
                if (!File.Exists(executablePath)) {
                    logger.LogInfo("Datei existiert nicht: " + executablePath);

                    // Retry or abort?
                    if (userNotificator.ApplicationNotFound(progId, executablePath) != retryResult)
                        return 1;

                    attempts++;
                    logger.LogInfo($"Retry {attempts}/{maxAttempts}");
                    continue;
                }

                // Build command line for App
                string commandLine = BuildCommandLine(fileName, additionalArgs);
                logger.LogInfo("Kommandozeile: " + executablePath + " " + commandLine);

                // The target's start result becomes the launcher's exit code.
                return winProcess.StartOrgData(executablePath, commandLine);
            }
            catch (UnauthorizedAccessException ex) {
                logger.LogException("Zugriff verweigert", ex);

                userNotificator.FileAccessError(fileName, ex);
                return 1;
            }
            catch (System.ComponentModel.Win32Exception ex) {
                logger.LogException("Win32-Fehler beim Prozessstart", ex);

                // executablePath is still null if the exception was raised before the registry
                // lookup finished.
                userNotificator.ProcessStartError(executablePath ?? "unbekannt",
                                                  BuildCommandLine(fileName, additionalArgs),
                                                  ex);

                return 1;
            }
            catch (Exception e) {
                logger.LogException("Unerwarteter Fehler in LaunchApplication()", e);

                userNotificator.GeneralError("Anwendungsstart", e);
                return 1;
            }
        }

        logger.LogInfo($"Maximale Anzahl von Wiederholungen erreicht: {maxAttempts}");

        MsgBox.Show($"Die Anwendung konnte nach {maxAttempts} Versuchen nicht gestartet werden.",
                               "braraVio Launcher",
                               MsgButtons.OK,
                               MsgImage.Error);

        return 1;
    }

    /// <summary>Determine the executable file name by reading the registry from HKEY_CLASSES_ROOT</summary>
    /// <param name="progId">The Prog ID</param>
    /// <returns>The executable file name or <see langword="null"/> if not found</returns>
    private string? GetExecutablePath(string progId) {
        logger.LogInfo("GetExecutablePath() - ProgID: " + progId);

        // Try all three Registry Sichten
        foreach (RegistryView view in Enum.GetValues<RegistryView>()) {
            string viewName = view switch
            {
                RegistryView.Default    => "Standard-Registry",
                RegistryView.Registry64 => "64-Bit Registry",
                RegistryView.Registry32 => "32-Bit Registry",
                _                       => view.ToString()
            };

            logger.LogInfo("Prüfe " + viewName + "...");

            string? path = GetExecutablePathFromRegistry(progId, view);
            if (string.IsNullOrEmpty(path))
                continue;

            logger.LogInfo("Pfad in " + viewName + " gefunden: " + path);
            return path;
        }

        logger.LogInfo("Kein Pfad gefunden für ProgID: " + progId);
        return null;
    }

    /// <summary>Determine the executable file name by reading the registry from HKEY_CLASSES_ROOT</summary>
    /// <param name="progId">The Prog ID</param>
    /// <param name="view">The current <see cref="RegistryView">registry view</see></param>
    /// <returns>The executable file name or <see langword="null"/> if not found</returns>
    private string? GetExecutablePathFromRegistry(string progId, RegistryView view) {
        try {
            using RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, view);

            using RegistryKey? progIdKey = baseKey.OpenSubKey(progId);

            if (progIdKey is null) {
                logger.LogInfo($"ProgID nicht gefunden in {view} Registry: {progId}");
                return null;
            }

            // HKEY_CLASSES_ROOT\{ProgID}\CLSID
            using RegistryKey? clsidKey = progIdKey.OpenSubKey("CLSID");
            if (clsidKey == null) {
                logger.LogInfo($"CLSID-Schlüssel nicht gefunden für ProgID: {progId} in {view}");
                return null;
            }

            // CLSID-Wert des ProgID (z.B. {30B3712A-248F-4C48-BBBA-4F911F17B3E2})
            if (clsidKey.GetValue(null) is not string clsid || string.IsNullOrEmpty(clsid)) {
                logger.LogInfo($"CLSID-Wert ist leer für ProgID: {progId} in {view}");
                return null;
            }

            logger.LogInfo($"CLSID gefunden in {view}: {clsid}");

            // HKEY_CLASSES_ROOT\CLSID\{CLSID}\LocalServer32
            using RegistryKey? localServer32Key = baseKey.OpenSubKey("CLSID\\" + clsid + "\\LocalServer32");
            if (localServer32Key == null) {
                logger.LogInfo($"LocalServer32-Schlüssel nicht gefunden für CLSID: {clsid} in {view}");
                return null;
            }

            if (localServer32Key.GetValue(null) is string path && !string.IsNullOrEmpty(path)) {
                // Remove quotes if present
                path = path.Trim();
                // A quoted value keeps only the text between the first two quotes, for example
                // "\"C:\\A B\\x.exe\" /Automation" gives C:\A B\x.exe. With no closing quote the
                // value is left as it is, leading quote included.
                if (path.StartsWith('\"')) {
                    int endQuote = path.IndexOf('\"', 1);
                    if (endQuote > 0) path = path[1..endQuote];
                }
                else {
                    // Remove command line arguments after the ".exe", keeping spaces in folder names
                    int exeIndex = path.IndexOf(".exe", StringComparison.OrdinalIgnoreCase);
                    int spaceIndex = exeIndex > 0 ? path.IndexOf(' ', exeIndex) : path.IndexOf(' ');
                    if (spaceIndex > 0) path = path[..spaceIndex];
                }

                logger.LogInfo($"LocalServer32 Pfad in {view}: {path}");
                return path;
            }

            logger.LogInfo($"LocalServer32-Wert ist leer für CLSID: {clsid} in {view}");
        }
        catch (Exception e) {
            logger.LogInfo($"Fehler beim Lesen der {view} Registry für ProgID: {progId} - {e.Message}");
        }

        return null;
    }

    /// <summary>Builds the complete command line for startup App</summary>
    /// <param name="fileName">The file name</param>
    /// <param name="additionalArgs">Additional command line arguments</param>
    private string BuildCommandLine(string fileName,
                                    string[] additionalArgs) {
        // Only the file name is quoted; extra arguments are joined as given, so any that contain
        // spaces must already be quoted by the caller. Example: file C:\a b.pdf with /p gives
        // "C:\a b.pdf" /p.
        List<string> args = [$"\"{fileName}\""];

        if (additionalArgs is { Length: > 0 })
            args.AddRange(additionalArgs);

        string result = string.Join(" ", args);

        logger.LogInfo($"BuildCommandLine() -> {result}");
        return result;
    }

    /// <summary>Launches the usage view window</summary>
    private void ShowUsage() {
        logger.LogInfo("ShowUsage() aufgerufen (WPF/MVVM)");

        usageView.Title = "braraVio Launcher - Hilfe";
        // The DataContext must be set before ShowDialog, because the view hooks its close command
        // in its Loaded handler.
        usageView.DataContext = usageViewModel;

        // Modal öffnen
        usageView.ShowDialog();
    }
}
