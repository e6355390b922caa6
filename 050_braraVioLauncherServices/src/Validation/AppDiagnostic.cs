/*
 * Checks a COM registration under HKEY_CLASSES_ROOT step by step: the ProgID key, the default
 * value of its CLSID subkey, the LocalServer32 default value of that CLSID, the file at that path,
 * and finally its version info. The first failing step fills the result with Error severity, a
 * message and solutions, and returns early. A readable file ends with Info severity and a
 * version-read failure with Warning. The private helpers swallow registry exceptions and report
 * them as false or null, so a registry failure reaches the caller as a result rather than as an
 * exception.
 */
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Enums;
using braraVio.Launcher.Contracts.Models.DTO;
using braraVio.Launcher.Contracts.Services.Validation;
using braraVio.Logging.Shared.Extensions;
using System;
using System.Diagnostics;
using System.IO;

namespace braraVio.Launcher.Services.Validation;

/// <inheritdoc cref="IAppDiagnostic"/>
internal class AppDiagnostic : IAppDiagnostic
{
    /// <summary>
    /// Used only to obtain a new result object at each CheckInstallation call.
    /// </summary>
    private readonly IServiceProvider _provider;
    private readonly ILogger<IAppDiagnostic> m_Logger;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="provider">Dependency Injection Container</param>
    /// <param name="logger">Fehlerprotokollierung</param>
    public AppDiagnostic(IServiceProvider provider, ILogger<IAppDiagnostic> logger)
    {
        _provider = provider;
        m_Logger = logger;
    }

    /// <inheritdoc/>
    public IDiagnosticResult CheckInstallation(string progId)
    {
        // Solutions are only ever added to and never cleared, so each call depends on the
        // container returning a fresh result rather than a shared one.
        IDiagnosticResult result = _provider.GetRequiredService<IDiagnosticResult>();

        m_Logger.LogInfo("Starte Diagnose für ProgID: " + progId, nameof(CheckInstallation));

        Boolean exists = CheckProgIdExists(progId);
        m_Logger.LogInfo($"ProgID existiert: {exists}", nameof(CheckInstallation));

        // A missing key and a registry read that threw are treated alike here.
        if (!exists)
        {
            result.Severity = DiagnosticSeverity.Error;
            result.Message = "Die Anwendung ist nicht in der Windows-Registry registriert.";
            result.Solutions.Add("Installieren Sie braraVio neu");
            result.Solutions.Add("Führen Sie eine Reparatur-Installation durch oder kontaktieren Sie den Support");
            return result;
        }

        // CLSID holen
        String clsid = GetClsidFromProgId(progId);
        m_Logger.LogInfo("CLSID: " + clsid, nameof(CheckInstallation));

        // Null covers a missing CLSID subkey, a non-string default value and an exception during
        // the lookup.
        if (string.IsNullOrEmpty(clsid))
        {
            result.Severity = DiagnosticSeverity.Error;
            result.Message = "Die CLSID für die Anwendung wurde nicht gefunden.";
            result.Solutions.Add("Die Registry-Einträge sind unvollständig");
            result.Solutions.Add("Führen Sie eine Reparatur-Installation durch");
            return result;
        }

        // LocalServer32 Pfad holen
        String localServerPath = GetLocalServerPath(clsid);
        m_Logger.LogInfo("LocalServer32 Pfad: " + localServerPath, nameof(CheckInstallation));

        // An empty or missing LocalServer32 value stops the check before any file access.
        if (string.IsNullOrEmpty(localServerPath))
        {
            result.Severity = DiagnosticSeverity.Error;
            result.Message = "Der Pfad zur Anwendung ist nicht registriert.";
            result.Solutions.Add("Die Registry-Einträge sind unvollständig");
            result.Solutions.Add("Führen Sie eine Reparatur-Installation durch");
            return result;
        }

        // Datei existiert?
        Boolean fileExists = File.Exists(localServerPath);
        m_Logger.LogInfo($"Datei existiert: {fileExists}", nameof(CheckInstallation));

        // File.Exists is also false for a path that cannot be accessed, so that case is reported
        // as a missing file.
        if (!fileExists)
        {
            result.Severity = DiagnosticSeverity.Error;
            result.Message = $"Die Programmdatei wurde nicht gefunden: {localServerPath}";
            result.Solutions.Add("Die Anwendung wurde möglicherweise deinstalliert");
            result.Solutions.Add("Bitte führen Sie eine Reparatur-Installation durch oder " +
                "installieren Sie braraVio neu oder " +
                "kontaktieren Sie den Support.");
            return result;
        }

        // Datei-Version holen
        try
        {
            // Reading the version can throw even though the file exists; that case lands in the
            // catch with Warning severity.
            FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(localServerPath);
            m_Logger.LogInfo("Datei-Version: " + versionInfo.FileVersion, nameof(CheckInstallation));

            result.Severity = DiagnosticSeverity.Info;
            result.Message = $"Die Anwendung wurde gefunden, aber der Pfad ist ungültig.\n" +
                $"Gefunden: {localServerPath}\n" +
                $"Version: {versionInfo.FileVersion}";
            result.Solutions.Add("Überprüfen Sie die Registry-Einträge");
        }
        catch (Exception ex)
        {
            m_Logger.LogInfo("Fehler beim Lesen der Datei-Informationen: " + ex.Message, nameof(CheckInstallation));
            result.Severity = DiagnosticSeverity.Warning;
            result.Message = $"Die Programmdatei existiert, kann aber nicht gelesen werden.";
            result.Solutions.Add("Die Datei ist möglicherweise beschädigt");
            result.Solutions.Add("Führen Sie eine Reparatur-Installation durch");
        }

        return result;
    }

    #region - - - - - - Private Methods - - - - - -

    /// <summary>
    /// prüft ob ProgID in Registry existiert
    /// </summary>
    /// <param name="progId">Datenbankanwendungs-ProgID</param>
    /// <returns>false, falls die ProgID nicht in der Registry gefunden wird</returns>
    private static Boolean CheckProgIdExists(String progId)
    {
        try
        {
            using Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(progId);
            // Registry.ClassesRoot uses the process's own registry view, so a 32-bit process sees
            // the 32-bit registrations on 64-bit Windows.
            return (key != null);
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// gibt die CLSID zu einer ProgID zurück
    /// </summary>
    /// <param name="progId">ProgID</param>
    /// <returns>CLSID falls vorhanden</returns>
    private static String GetClsidFromProgId(String progId)
    {
        try
        {
            using Microsoft.Win32.RegistryKey progIdKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(progId);
            using Microsoft.Win32.RegistryKey clsidKey = progIdKey?.OpenSubKey("CLSID");
            // GetValue(null) reads the key's default value; a non-string value becomes null
            // through the as cast.
            return clsidKey?.GetValue(null) as String;
        }
        catch
        {
            return null;
        }
    }

    /// <summary>
    /// gibt den LocalServer32 Pfad zurück
    /// </summary>
    /// <param name="clsid">CLSID</param>
    /// <returns>Pfad zum COM-Server (Datenbankanwendung) falls vorhanden</returns>
    private static String GetLocalServerPath(String clsid)
    {
        try
        {
            using Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey($@"CLSID\{clsid}\LocalServer32");
            // Trim('"') removes quotes only at the two ends: "C:\App\app.exe" becomes
            // C:\App\app.exe, while any text after the path is left in place.
            return (key?.GetValue(null) as String)?.Trim('"');
        }
        catch
        {
            return null;
        }
    }
    #endregion - - - - - - Private Methods - - - - - -
}
