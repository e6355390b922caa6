/*
 * Command whose Execute and CanExecute behaviour comes from replaceable delegates, ExecuteCallback
 * and CanExecuteCallback.
 */
using System;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands
{
    public interface IBaseCommand : ICommand
    {
        // Fields:-----------

        Action<object> ExecuteCallback { get; set; }
        Predicate<object> CanExecuteCallback { get; set; }
    }
}
