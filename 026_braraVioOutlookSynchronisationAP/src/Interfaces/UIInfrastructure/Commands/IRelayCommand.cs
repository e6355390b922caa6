/*
 * Delegates Execute and CanExecute to settable callbacks and adds RaiseCanExecuteChanged, for
 * owners to call when the CanExecuteCallback result may have changed.
 */
using System;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands
{
    // Docs: https://www.codeproject.com/Articles/819564/Delegate-Command-and-Relay-Command

    public interface IRelayCommand : ICommand
    {
        // Fields:----------------

        Action<object> ExecuteCallback { get; set; }
        Predicate<object> CanExecuteCallback { get; set; }

        // Methods:---------------

        void RaiseCanExecuteChanged();
    }
}
