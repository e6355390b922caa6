using System;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands
{
    /// <summary>
    /// A command that hands Execute and CanExecute to the callbacks its owner sets.
    /// </summary>
    public class RelayCommand : IRelayCommand
    {
        public event EventHandler CanExecuteChanged;

        public Action<object> ExecuteCallback { get; set; }

        public Predicate<object> CanExecuteCallback { get; set; }

        public bool CanExecute(object parameter) => CanExecuteCallback?.Invoke(parameter) ?? true;

        public void Execute(object parameter) => ExecuteCallback?.Invoke(parameter);

        public void RaiseCanExecuteChanged() => CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}
