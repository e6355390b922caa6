/*
 * Opens the folder that holds the configured log file by handing the directory part of the log
 * path to IWinProcess.Start. Like the other log commands, it is enabled only while file logging is
 * on and the path is non-blank. When no folder can be taken from the path, or the folder does not
 * exist yet, the user gets an info message instead. Any exception is logged and shown as an error.
 */
using System;
using System.IO;

using Microsoft.Extensions.Logging;

using braraVio.Launcher.Contracts.Services.AppEvent;
using braraVio.Launcher.Contracts.Services.UI;

using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Shared.Extensions;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    internal sealed class OpenLogFolderCommand : BaseCommand, Contracts.IOpenLogFolderCommand
    {
        private readonly ILogger<Contracts.IOpenLogFolderCommand> _logger;
        private readonly ILogFileOptions _logFileOptions;
        private readonly IWinProcess _winProcess;
        private readonly IUserNotificator _userNotificator;

        public OpenLogFolderCommand(
            ILogger<Contracts.IOpenLogFolderCommand> logger,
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

        protected override bool CanExecuteSubscriber(object? parameter)
            => _logFileOptions.Enabled
            && !string.IsNullOrWhiteSpace(_logFileOptions.Path);

        protected override void ExecuteSubscriber(object? parameter)
        {
            try
            {
                // Strips the file name: C:\Logs\launcher.log gives C:\Logs. A bare name such as
                // launcher.log gives an empty string and a root path gives null; both lead to the
                // info branch below.
                var directory = Path.GetDirectoryName(_logFileOptions.Path);

                // Directory.Exists returns false for a missing folder instead of throwing, so a
                // log folder not yet created is reported as info, not as an error.
                if (!string.IsNullOrWhiteSpace(directory)
                    && Directory.Exists(directory))
                {
                    _logger.LogInfo("Benutzer öffnet Log-Verzeichnis");
                    _winProcess.Start(directory);
                }
                else
                {
                    _userNotificator.ShowInfo(
                        "Das Log-Verzeichnis existiert noch nicht.", "braraVio Launcher");
                }
            }
            catch (Exception ex)
            {
                _logger.LogException("Fehler beim Öffnen des Log-Verzeichnisses", ex);
                _userNotificator.ShowError(
                    $"Fehler beim Öffnen des Verzeichnisses:\n{ex.Message}", "braraVio Launcher");
            }
        }
    }
}
