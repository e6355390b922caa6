/*
 * Copies the configured log file path to the clipboard and tells the user the outcome through a
 * notification. The command is enabled only while file logging is on and a non-blank path is set.
 * Execution sets the clipboard text, writes an info log entry and shows a confirmation. Any
 * exception from those steps is logged and shown to the user as an error message instead.
 */
using System;

using Microsoft.Extensions.Logging;

using braraVio.Launcher.Contracts.Services.SystemIO;
using braraVio.Launcher.Contracts.Services.UI;

using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Shared.Extensions;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    internal sealed class CopyLogPathCommand : BaseCommand, Contracts.ICopyLogPathCommand
    {
        private readonly ILogger<Contracts.ICopyLogPathCommand> _logger;
        private readonly ILogFileOptions _logFileOptions;
        private readonly IClipboardClient _clipboardClient;
        private readonly IUserNotificator _userNotificator;

        public CopyLogPathCommand(
            ILogger<Contracts.ICopyLogPathCommand> logger,
            ILogFileOptions logFileOptions,
            IClipboardClient clipboardClient,
            IUserNotificator userNotificator)
        {
            // Both callbacks must be wired before BaseCommand's CanExecute or Execute runs,
            // because those invoke the fields directly; no handler is attached yet, so the change
            // notification each setter raises reaches nobody.
            CanExecuteCallback = CanExecuteSubscriber;
            ExecuteCallback = ExecuteSubscriber;
            _logger = logger;
            _logFileOptions = logFileOptions;
            _clipboardClient = clipboardClient;
            _userNotificator = userNotificator;
        }

        protected override bool CanExecuteSubscriber(object? parameter)
            => _logFileOptions.Enabled
            && !string.IsNullOrWhiteSpace(_logFileOptions.Path);

        protected override void ExecuteSubscriber(object? parameter)
        {
            try
            {
                _clipboardClient.SetText(_logFileOptions.Path);
                _logger.LogInfo("Log-Pfad in Zwischenablage kopiert");

                _userNotificator.ShowInfo(
                    "Der Pfad wurde in die Zwischenablage kopiert.", "braraVio Launcher");
            }
            catch (Exception ex)
            {
                _logger.LogException("Fehler beim Kopieren in Zwischenablage", ex);
                _userNotificator.ShowError(
                    $"Fehler: {ex.Message}", "braraVio Launcher");
            }
        }
    }
}
