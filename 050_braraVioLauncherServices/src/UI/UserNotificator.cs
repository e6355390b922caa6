/*
 * Shows the launcher's German message boxes for information and for several kinds of failure,
 * logging most failure cases before the dialog appears. ApplicationNotFound asks the injected
 * IAppDiagnostic to check the ProgID and turns its message, solutions and severity into the dialog
 * text and icon. FileAccessError picks its list of causes by exception type, and GeneralError
 * names the log file when file logging is on. All dialogs are modal, so each method blocks the
 * calling thread until the user closes the box.
 */
using Microsoft.Extensions.Logging;
using braraVio.Launcher.Contracts.Constants;
using braraVio.Launcher.Contracts.Enums;
using braraVio.Launcher.Contracts.Services.UI;
using braraVio.Launcher.Contracts.Services.Validation;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Shared.Extensions;
using System;
using System.IO;
using System.Text;
using System.Windows;

namespace braraVio.Launcher.Services.UI;

/// <inheritdoc cref="IUserNotificator"/>
internal class UserNotificator : IUserNotificator
{
    private readonly ILogger<IUserNotificator> m_Logger;
    /// <summary>
    /// Only GeneralError uses these options, reading Enabled and Path while it builds the dialog.
    /// </summary>
    private readonly ILogFileOptions m_FileOptions;
    /// <summary>
    /// Only ApplicationNotFound uses this, running a new installation check each time it is called.
    /// </summary>
    private readonly IAppDiagnostic m_AppDiagnostic;

    /// <summary>
    /// initialisiert Instanz
    /// </summary>
    /// <param name="logger">Fehlerprotokollierung</param>
    /// <param name="fileOptions">Konfiguration der Log-Datei</param>
    /// <param name="appDiagnostic">Service für Anwendungsdiagnose</param>
    public UserNotificator(ILogger<IUserNotificator> logger,
        ILogFileOptions fileOptions,
        IAppDiagnostic appDiagnostic)
    {
        m_Logger = logger;
        m_FileOptions = fileOptions;
        m_AppDiagnostic = appDiagnostic;
    }

    #region - - - - - - IUserNotificator Implementation - - - - - -

    /// <inheritdoc/>
    public void ShowInfo(String message, String title)
    {
        MessageBox.Show(message, title, MessageBoxButton.OK, MessageBoxImage.Information);
    }

    /// <inheritdoc/>
    public void ShowError(String message, String title)
    {
        // ShowInfo and ShowError only show the box and write nothing to the log.
        MessageBox.Show(message,
            title,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
    }

    /// <inheritdoc/>
    public MessageBoxResult ApplicationNotFound(String progId, String searchedPath)
    {
        // Logged before the diagnosis runs, so the entry exists even if CheckInstallation throws.
        m_Logger.LogInfo($"Anwendung nicht gefunden - ProgID: {progId}, Pfad: {searchedPath}", nameof(ApplicationNotFound));

        // Diagnose durchführen
        var diagnostic = m_AppDiagnostic.CheckInstallation(progId);

        StringBuilder message = new StringBuilder();

        message.AppendLine($"Die braraVio Datenbank-Anwendung wurde nicht gefunden.");
        message.AppendLine();
        message.AppendLine($"Gesuchte Anwendung: {progId}");
        // The expected-path line is left out when searchedPath is null or empty.
        if (!String.IsNullOrEmpty(searchedPath))
        {
            message.AppendLine($"Erwarteter Pfad: {searchedPath}");
        }
        message.AppendLine();

        // Diagnose-Ergebnis anzeigen
        message.AppendLine("Diagnose:");
        // The diagnostic message may itself span several lines; it is added unchanged.
        message.AppendLine(diagnostic.Message);
        message.AppendLine();
        message.AppendLine("Mögliche Lösungen:");

        // Each solution becomes one bullet line, in the order the diagnosis added them.
        foreach (var solution in diagnostic.Solutions)
        {
            message.AppendLine($"• {solution}");
        }

        // Only Error severity gets the error icon; Warning and Info both show the warning icon.
        MessageBoxImage icon = (diagnostic.Severity == DiagnosticSeverity.Error)
            ? MessageBoxImage.Error
            : MessageBoxImage.Warning;

        // The box offers only OK, so the returned value carries no choice for the caller.
        return MessageBox.Show(message.ToString(),
            "braraVio Launch - Anwendung nicht gefunden",
            MessageBoxButton.OK,
            icon);
    }

    /// <inheritdoc/>
    public void RegistryError(String progId, Exception ex)
    {
        // The full exception goes to the log, while the dialog shows only its message.
        m_Logger.LogException($"Registry-Fehler für ProgID '{progId}'", ex, nameof(RegistryError));

        StringBuilder message = new StringBuilder();

        message.AppendLine($"Fehler beim Zugriff auf die Windows-Registry.");
        message.AppendLine();
        message.AppendLine($"ProgID: {progId}");
        message.AppendLine($"Fehler: {ex.Message}");
        message.AppendLine();
        message.AppendLine("Mögliche Ursachen:");
        message.AppendLine("• braraVio ist nicht korrekt installiert");
        message.AppendLine("• Die Registry-Einträge wurden beschädigt");
        message.AppendLine("• Unzureichende Berechtigungen");
        message.AppendLine();
        message.AppendLine("Empfohlene Maßnahmen:");
        message.AppendLine("1. Führen Sie eine Reparatur-Installation von braraVio durch");
        message.AppendLine("2. Kontaktieren Sie den Support");

        MessageBox.Show(message.ToString(),
            "braraVio Launch - Registry-Fehler",
            MessageBoxButton.OK,
            MessageBoxImage.Error);
    }

    /// <inheritdoc/>
    public MessageBoxResult FileAccessError(String fileName, Exception ex)
    {
        // Unlike RetryFileOpenError below, this logs the exception and explains likely causes
        // before asking.
        m_Logger.LogException($"Datei-Zugriffsfehler: {fileName}", ex, nameof(FileAccessError));

        StringBuilder message = new StringBuilder();

        message.AppendLine($"Die Datei konnte nicht geöffnet werden.");
        message.AppendLine();
        message.AppendLine($"Datei: {fileName}");
        message.AppendLine($"Fehler: {ex.Message}");
        message.AppendLine();

        // FileNotFoundException derives from IOException, so it must be tested before the
        // IOException branch or it would get the generic I/O text. Other exception types get no
        // cause section at all.
        if (ex is FileNotFoundException)
        {
            message.AppendLine("Die Datei existiert nicht.");
            message.AppendLine();
            message.AppendLine("Mögliche Ursachen:");
            message.AppendLine("• Die Datei wurde verschoben oder gelöscht");
            message.AppendLine("• Der Pfad ist ungültig");
            message.AppendLine("• Das Netzlaufwerk ist nicht verfügbar");
        }
        else if (ex is UnauthorizedAccessException)
        {
            message.AppendLine("Zugriff verweigert.");
            message.AppendLine();
            message.AppendLine("Mögliche Ursachen:");
            message.AppendLine("• Unzureichende Berechtigungen");
            message.AppendLine("• Die Datei ist schreibgeschützt");
            message.AppendLine("• Die Datei wird von einem anderen Programm verwendet");
        }
        else if (ex is IOException)
        {
            message.AppendLine("Ein-/Ausgabefehler.");
            message.AppendLine();
            message.AppendLine("Mögliche Ursachen:");
            message.AppendLine("• Die Datei wird bereits verwendet");
            message.AppendLine("• Netzwerkprobleme");
            message.AppendLine("• Festplattenfehler");
        }

        message.AppendLine();
        message.AppendLine("Möchten Sie es erneut versuchen?");

        // The caller gets OK (try again) or Cancel back and decides itself whether to try again;
        // .NET Framework's MessageBox has no Retry button.
        return MessageBox.Show(message.ToString(),
            "braraVio Launch - Dateifehler",
            MessageBoxButton.OKCancel,
            MessageBoxImage.Warning);
    }

    /// <inheritdoc/>
    public void ProcessStartError(String exePath, String arguments, Exception ex)
    {
        // The executable and the arguments are logged on one line, separated by a space.
        m_Logger.LogException($"Prozess-Start-Fehler: {exePath} {arguments}", ex, nameof(ProcessStartError));

        StringBuilder message = new StringBuilder();

        message.AppendLine($"Die Anwendung konnte nicht gestartet werden.");
        message.AppendLine();
        message.AppendLine($"Programm: {exePath}");
        // The arguments are shown verbatim; an empty or null value leaves the label with nothing
        // after it.
        message.AppendLine($"Parameter: {arguments}");
        message.AppendLine($"Fehler: {ex.Message}");
        message.AppendLine();
        message.AppendLine("Mögliche Ursachen:");
        message.AppendLine("• Die Programmdatei ist beschädigt");
        message.AppendLine("• Fehlende Abhängigkeiten (DLLs)");
        message.AppendLine("• Unzureichende Berechtigungen");
        message.AppendLine("• Antivirus-Software blockiert die Ausführung");
        message.AppendLine();
        message.AppendLine("Empfohlene Maßnahmen:");
        message.AppendLine("1. Überprüfen Sie die Programmdatei");
        message.AppendLine("2. Führen Sie eine Reparatur-Installation durch");
        message.AppendLine("3. Prüfen Sie die Antivirus-Einstellungen");
        message.AppendLine("4. Kontaktieren Sie den Support");

        MessageBox.Show(message.ToString(),
            "braraVio Launch - Startfehler",
            MessageBoxButton.OK,
            MessageBoxImage.Error);
    }

    /// <inheritdoc/>
    public void GeneralError(String context, Exception ex)
    {
        m_Logger.LogException($"Allgemeiner Fehler in {context}", ex, nameof(GeneralError));

        StringBuilder message = new StringBuilder();

        message.AppendLine($"Ein unerwarteter Fehler ist aufgetreten: {context}");
        message.AppendLine();
        // Name gives the exception type without its namespace.
        message.AppendLine($"Fehlertyp: {ex.GetType().Name}");
        message.AppendLine($"Nachricht: {ex.Message}");

        // The log path is shown only when file logging is enabled, so the user is not pointed to a
        // file that is never written.
        if (m_FileOptions.Enabled)
        {
            message.AppendLine();
            message.AppendLine("Details wurden protokolliert in:");
            // The path is shown as configured, without checking that the file exists.
            message.AppendLine(m_FileOptions.Path);
        }

        MessageBox.Show(message.ToString(),
            "braraVio Launch - Fehler",
            MessageBoxButton.OK,
            MessageBoxImage.Error);
    }

    /// <inheritdoc/>
    public Boolean RetryFileOpenError(String fileName, Exception ex)
    {
        // Returns true only when the user picks OK. Cancel gives false, and so does closing the
        // box, which returns Cancel for an OK/Cancel box.
        return MessageBox.Show($"Die Datei konnte nicht geöffnet werden:\n\n" +
                $"Datei: {fileName}\n" +
                $"Fehler: {ex.Message}\n\n" +
                $"Möchten Sie es erneut versuchen?",
                "braraVio Launch",
                MessageBoxButton.OKCancel,
                MessageBoxImage.Warning) == MessageBoxResult.OK;
    }
    #endregion - - - - - - IUserNotificator Implementation - - - - - -
}
