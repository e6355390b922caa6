/*
 * Builds a German diagnostics report on the running application, the operating system and the COM
 * registration of one fixed ProgID, then logs it and shows it in a modal message box. The
 * registration is looked up separately in the 32-bit and the 64-bit registry view. For each view
 * the report lists whether an entry was found, the extracted executable path, whether that file
 * exists and its file version. The closing verdict looks at a single path and prefers the 32-bit
 * one when both views have an entry.
 */
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Services.UI;
using braraVio.Logging.Shared.Extensions;
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows;
using System.Windows.Controls;

namespace braraVio.Launcher.Services.UI;

/// <inheritdoc cref="IDiagnosticsNotificator"/>
internal class DiagnosticsNotificator : IDiagnosticsNotificator
{
    private readonly ILogger<IDiagnosticsNotificator> m_Logger;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="logger">Fehlerprotokollierung</param>
    public DiagnosticsNotificator(ILogger<IDiagnosticsNotificator> logger)
    {
        m_Logger = logger;
    }

    /// <inheritdoc/>
    public void ShowReport()
    {
        m_Logger.LogInfo("ShowDiagnosis() aufgerufen", nameof(ShowReport));

        StringBuilder info = new StringBuilder();

        info.AppendLine("═══════════════════════════════════════════════════════");
        info.AppendLine("  braraVio Launch - System-Diagnose");
        info.AppendLine("═══════════════════════════════════════════════════════");
        info.AppendLine();

        // System-Informationen
        info.AppendLine("ANWENDUNG:");
        Assembly assembly = Assembly.GetExecutingAssembly();
        // The version below comes from the executing assembly and the path from the entry
        // assembly. The entry assembly is null when the process has no managed entry point, and
        // the executing assembly is then used instead.
        Assembly entryAssembly = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
        info.AppendLine($"  Version:        {assembly.GetName().Version}");
        info.AppendLine($"  Pfad:           {entryAssembly.Location}");
        info.AppendLine($"  Plattform:      {(Environment.Is64BitProcess ? "64-Bit" : "32-Bit")}");
        info.AppendLine();

        info.AppendLine("SYSTEM:");
        info.AppendLine($"  OS:             {Environment.OSVersion}");
        info.AppendLine($"  64-Bit OS:      {(Environment.Is64BitOperatingSystem ? "Ja" : "Nein")}");
        info.AppendLine($"  .NET Version:   {Environment.Version}");
        info.AppendLine($"  Benutzer:       {Environment.UserName}");
        info.AppendLine($"  Computer:       {Environment.MachineName}");
        info.AppendLine();

        // Registry Diagnosis
        info.AppendLine("REGISTRY-DIAGNOSE:");

        const String dbApp = "braraVio.Data.Application";

        // Both views are queried explicitly, so the result does not depend on whether this process
        // runs as 32- or 64-bit.
        Boolean registry32Found = CheckProgIdInRegistry(dbApp, RegistryView.Registry32, out String registry32ExePath);
        Boolean registry64Found = CheckProgIdInRegistry(dbApp, RegistryView.Registry64, out String registry64ExePath);

        info.AppendLine($"  ProgID:         {dbApp}");
        info.AppendLine();
        info.AppendLine($"  32-Bit Registry: {(registry32Found ? "✓ Gefunden" : "✗ Nicht gefunden")}");
        if (registry32Found)
        {
            info.AppendLine($"    Pfad:         {registry32ExePath}");
            info.AppendLine($"    Existiert:    {(File.Exists(registry32ExePath) ? "✓ Ja" : "✗ Nein")}");
            // The version is read only for an existing file, since GetVersionInfo throws
            // FileNotFoundException for a missing one.
            if (File.Exists(registry32ExePath))
            {
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(registry32ExePath);
                info.AppendLine($"    Version:      {versionInfo.FileVersion}");
            }
        }

        info.AppendLine();
        info.AppendLine($"  64-Bit Registry: {(registry64Found ? "✓ Gefunden" : "✗ Nicht gefunden")}");
        if (registry64Found)
        {
            info.AppendLine($"    Pfad:         {registry64ExePath}");
            info.AppendLine($"    Existiert:    {(File.Exists(registry64ExePath) ? "✓ Ja" : "✗ Nein")}");
            if (File.Exists(registry64ExePath))
            {
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(registry64ExePath);
                info.AppendLine($"    Version:      {versionInfo.FileVersion}");
            }
        }

        info.AppendLine();
        info.AppendLine("DIAGNOSE-ERGEBNIS:");
        info.AppendLine("───────────────────────────────────────────────────────");

        if (!registry32Found && !registry64Found)
        {
            info.AppendLine("✗ PROBLEM: braraVio ist nicht registriert!");
            info.AppendLine();
            info.AppendLine("Lösungen:");
            info.AppendLine("  • Installieren Sie braraVio neu");
            info.AppendLine("  • Führen Sie eine Reparatur-Installation durch");
        }
        else if (registry32Found || registry64Found)
        {
            // Only this path decides the verdict. With entries in both views, a missing 32-bit
            // file yields the problem text even when the 64-bit file exists.
            var exePath = registry32Found ? registry32ExePath : registry64ExePath;
            if (!File.Exists(exePath))
            {
                info.AppendLine("✗ PROBLEM: Die registrierte Datei existiert nicht!");
                info.AppendLine();
                info.AppendLine("Lösungen:");
                info.AppendLine("  • Führen Sie eine Reparatur-Installation durch");
                info.AppendLine("  • Installieren Sie braraVio neu");
            }
            else
            {
                info.AppendLine("✓ STATUS: Alles OK");
                info.AppendLine();
                info.AppendLine("Die braraVio Installation wurde gefunden und");
                info.AppendLine("sollte korrekt funktionieren.");
            }
        }

        m_Logger.LogInfo("Diagnose-Informationen angezeigt", nameof(ShowReport));
        // The whole report goes into the log as one entry before the blocking dialog is shown.
        m_Logger.LogInfo(info.ToString(), nameof(ShowReport));
        MessageBox.Show(info.ToString(), "braraVio Launch - Diagnose", MessageBoxButton.OK, MessageBoxImage.Information);
    }

    #region - - - - - - Private Methods - - - - - -

    /// <summary>
    /// prüft ProgID in spezifischer Registry-Ansicht
    /// </summary>
    private Boolean CheckProgIdInRegistry(String progId, RegistryView view, out String exePath)
    {
        // Set to null first so that every false return leaves it null.
        exePath = null;

        try
        {
            using RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, view);
            using RegistryKey progIdKey = baseKey.OpenSubKey(progId);
            using RegistryKey clsidKey = progIdKey?.OpenSubKey("CLSID");

            // Null here also covers a missing ProgID key, because the null-conditional chain above
            // stops at the first missing key.
            if (clsidKey == null)
                return false;

            // GetValue(null) reads the default value; a non-string value becomes null and ends the
            // lookup.
            String clsid = clsidKey.GetValue(null) as String;
            if (String.IsNullOrEmpty(clsid))
                return false;

            using RegistryKey serverKey = baseKey.OpenSubKey($@"CLSID\{clsid}\LocalServer32");
            if (serverKey == null)
                return false;

            String serverPath = serverKey.GetValue(null) as String;
            if (String.IsNullOrEmpty(serverPath))
                return false;

            // Pfad bereinigen
            serverPath = serverPath.Trim();
            // Quoted form: for "C:\Program Files\App\app.exe" /automation, the closing quote is
            // found from index 1 and only the text between the quotes is kept, which drops the
            // arguments. Without a closing quote the value stays as it is, leading quote included.
            if (serverPath.StartsWith("\""))
            {
                Int32 endQuote = serverPath.IndexOf("\"", 1, StringComparison.Ordinal);
                if (endQuote > 0)
                    serverPath = serverPath.Substring(1, endQuote - 1);
            }
            else
            {
                // Example: C:\Apps\app.exe /automation is cut at the space after ".exe", giving
                // C:\Apps\app.exe. A value without ".exe" is cut at its first space, and a value
                // without spaces stays whole.
                Int32 exeIndex = serverPath.IndexOf(".exe", StringComparison.OrdinalIgnoreCase);
                Int32 spaceIndex = exeIndex > 0
                    ? serverPath.IndexOf(" ", exeIndex, StringComparison.Ordinal)
                    : serverPath.IndexOf(" ", StringComparison.Ordinal);
                // An unquoted path is cut at the first space after its ".exe", so spaces in folder
                // names are kept and trailing arguments are dropped.
                if (spaceIndex > 0)
                    serverPath = serverPath.Substring(0, spaceIndex);
            }

            exePath = serverPath;
            return true;
        }
        catch (Exception ex)
        {
            // Registry errors, for example missing access rights, are logged at info level and
            // reported as not found, with exePath left null.
            m_Logger.LogInfo($"Fehler beim Prüfen der {view} Registry: {ex.Message}", nameof(CheckProgIdInRegistry));
            return false;
        }
    }
    #endregion - - - - - - Private Methods - - - - - -
}
