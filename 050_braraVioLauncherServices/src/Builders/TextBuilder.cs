/*
 * Builds the German usage text that the launcher shows. It fills an IUsageInfo taken from the
 * container with the name, file name and version of the entry assembly, the process bitness, the
 * runtime version and the log settings. The text then gives the call syntax, the /ShowLog and
 * /Diagnose switches, an example line and where the log is written.
 */
using braraVio.Launcher.Contracts.Constants;
using braraVio.Launcher.Contracts.Models.DTO;
using braraVio.Launcher.Contracts.Services.Builders;
using braraVio.Logging.Contracts.Models.Config;
using Microsoft.Extensions.DependencyInjection;
using System;
using System.IO;
using System.Reflection;
using System.Text;

namespace braraVio.Launcher.Services.Builders;

/// <inheritdoc cref="ITextBuilder"/>
internal sealed class TextBuilder : ITextBuilder
{
    private readonly IServiceProvider m_Provider;
    private readonly ILogFileOptions m_LogFileOptions;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="provider">Dependency Injection Container</param>
    /// <param name="logFileOptions">Konfiguration der Log-Datei</param>
    public TextBuilder(IServiceProvider provider, ILogFileOptions logFileOptions)
    {
        m_Provider = provider;
        m_LogFileOptions = logFileOptions;
    }

    /// <inheritdoc/>
    public String ShowUsage()
    {
        // GetEntryAssembly returns null when no managed executable started the process, so the
        // executing assembly stands in and Location and Version still have an assembly to come
        // from.
        Assembly entryAssembly = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
        // GetRequiredService throws if no IUsageInfo is registered.
        IUsageInfo usage = m_Provider.GetRequiredService<IUsageInfo>();
        usage.AppName = AppIdentity.AppName;
        usage.ExeName = Path.GetFileName(entryAssembly.Location);
        usage.ProgId = AppIdentity.ProgId;
        usage.Version = entryAssembly.GetName().Version;
        usage.Is64BitProcess = Environment.Is64BitProcess;
        usage.DotNetVersion = Environment.Version;
        usage.LoggingEnabled = m_LogFileOptions.Enabled;
        // When logging is off, LogPath stays null and the text prints the disabled notice instead
        // of a path.
        usage.LogPath = m_LogFileOptions.Enabled ? m_LogFileOptions.Path : null;

        StringBuilder text = new StringBuilder();
        text.AppendLine($"{usage.AppName} {usage.Version} ({(usage.Is64BitProcess ? "64-Bit" : "32-Bit")}, .NET {usage.DotNetVersion})");
        text.AppendLine();
        text.AppendLine("Aufruf:");
        text.AppendLine($"  {usage.ExeName} \"ProgID\" \"Pfad\\Datei.ext\" [weitere Parameter]");
        text.AppendLine($"  {usage.ExeName} /ShowLog     Log-Datei anzeigen");
        text.AppendLine($"  {usage.ExeName} /Diagnose    Diagnose der Installation ({usage.ProgId})");
        text.AppendLine();
        text.AppendLine($"Beispiel:");
        text.AppendLine($"  {usage.ExeName} \"{usage.ProgId}\" \"C:\\Daten\\Firma.odb\"");
        text.AppendLine();
        text.AppendLine(usage.LoggingEnabled ? $"Log-Datei: {usage.LogPath}" : "Logging ist deaktiviert.");
        return text.ToString();
    }
}
