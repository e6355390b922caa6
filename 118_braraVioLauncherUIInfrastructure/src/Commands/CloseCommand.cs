/*
 * A command that can always run; each execution raises RequestClose for whoever subscribed, such
 * as a dialog that closes itself.
 */
using System;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    internal sealed class CloseCommand : BaseCommand, Contracts.ICloseCommand
    {
        /// <summary>
        /// Raised with no arguments on every execution; with no subscribers, executing does
        /// nothing.
        /// </summary>
        public event Action? RequestClose;

        public CloseCommand()
        {
            CanExecuteCallback = CanExecuteSubscriber;
            ExecuteCallback = ExecuteSubscriber;
        }

        protected override bool CanExecuteSubscriber(object? parameter) => true;

        protected override void ExecuteSubscriber(object? parameter) => RequestClose?.Invoke();
    }
}
