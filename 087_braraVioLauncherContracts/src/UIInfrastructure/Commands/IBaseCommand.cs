/*
 * Extends ICommand with settable execute and can-execute callbacks. OnCanExecuteChanged lets
 * owners signal that CanExecute should be queried again.
 */
using System;
using System.Windows.Input;

namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;
public interface IBaseCommand :ICommand
{
    Action<object> ExecuteCallback { get; set; }
    Predicate<object> CanExecuteCallback { get; set; }
    void OnCanExecuteChanged();

}
