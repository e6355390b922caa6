/*
 * Starts the diagnostics report from the help dialog: it logs the request, raises RequestClose,
 * then asks the diagnostics notificator to show its report. It is always executable.
 */
using System;

using Microsoft.Extensions.Logging;

using braraVio.Launcher.Contracts.Services.UI;

using braraVio.Logging.Shared.Extensions;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    internal sealed class DiagnoseCommand : BaseCommand, Contracts.IDiagnoseCommand
    {
        public event Action? RequestClose;
        private readonly ILogger<Contracts.IDiagnoseCommand> _logger;
        private readonly IDiagnosticsNotificator _diagnosticsNotificator;

        public DiagnoseCommand(
            ILogger<Contracts.IDiagnoseCommand> logger,
            IDiagnosticsNotificator diagnosticsNotificator)
        {
            CanExecuteCallback = CanExecuteSubscriber;
            ExecuteCallback = ExecuteSubscriber;
            _logger = logger;
            _diagnosticsNotificator = diagnosticsNotificator;
        }

        protected override bool CanExecuteSubscriber(object? parameter) => true;

        protected override void ExecuteSubscriber(object? parameter)
        {
            _logger.LogInfo("Benutzer startet Diagnose über Hilfe-Dialog");

            // Event handlers run synchronously, so whatever listens for the close request has
            // finished before the report is shown; swapping these two lines reverses that order.
            RequestClose?.Invoke();
            _diagnosticsNotificator.ShowReport();
        }
    }
}
