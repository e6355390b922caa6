/*
 * Opens the configured log file by passing its path to IWinProcess.Start. The command is enabled
 * only while file logging is on and the path is non-blank. Any exception while starting is logged
 * and reported to the user as an error dialog that includes the exception message.
 */
using System;

using Microsoft.Extensions.Logging;

using braraVio.Launcher.Contracts.Services.AppEvent;
using braraVio.Launcher.Contracts.Services.UI;

using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Shared.Extensions;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    internal sealed class OpenLogCommand : BaseCommand, Contracts.IOpenLogCommand
    {
        private readonly ILogger<Contracts.IOpenLogCommand> _logger;
        private readonly ILogFileOptions _logFileOptions;
        private readonly IWinProcess _winProcess;
        private readonly IUserNotificator _userNotificator;

        public OpenLogCommand(
            ILogger<Contracts.IOpenLogCommand> logger,
            ILogFileOptions logFileOptions,
            IWinProcess winProcess,
            IUserNotificator userNotificator)
        {
            CanExecuteCallback = CanExecuteSubscriber;
            ExecuteCallback = ExecuteSubscriber;
            _logger = logger;
            _logFileOptions = logFileOptions;
            _winProcess = winProcess;
            _userNotificator = userNotificator;
        }

        /// <summary>
        /// Reread on every CanExecute call, so changes to the options only reach the UI after
        /// CanExecuteChanged is raised, for example through UsageViewModel.RefreshCommandStates.
        /// </summary>
        protected override bool CanExecuteSubscriber(object? parameter)
            => _logFileOptions.Enabled
            && !string.IsNullOrWhiteSpace(_logFileOptions.Path);

        protected override void ExecuteSubscriber(object? parameter)
        {
            // Execute does not recheck the enabled flag or the path; it relies on callers honoring
            // CanExecute first.
            try
            {
                _logger.LogInfo("Benutzer öffnet Log-Datei über Hilfe-Dialog");
                _winProcess.Start(_logFileOptions.Path);
            }
            catch (Exception ex)
            {
                _logger.LogException("Fehler beim Öffnen der Log-Datei", ex);
                _userNotificator.ShowError(
                    $"Fehler beim Öffnen der Log-Datei:\n{ex.Message}", "braraVio Launcher");
            }
        }
    }
}
