using System;
using System.Windows.Input;

namespace braraVio.Version.Information.Models;

/// <summary>
/// Defines a command that needs a manual trigger to evaluate the CanExecute state
/// </summary>
public interface IRelayCommand : ICommand
{
    /// <summary>
    /// Updates the state of the can execute.
    /// </summary>
    void UpdateCanExecuteState();
}

/// <summary>
/// Simple delegate command for MVVM
/// </summary>
public class RelayCommand : IRelayCommand
{

    private readonly Predicate<object> _canExecute;

    private readonly Action<object> _executeAction;

    public event EventHandler CanExecuteChanged;

    public RelayCommand(Action<object> executeAction, Predicate<object> canExecute = null)
    {
        _canExecute = canExecute;
        _executeAction = executeAction;
    }

    public bool CanExecute(object parameter)
    {
        // No predicate means the command is always enabled.
        return _canExecute == null || _canExecute(parameter);
    }

    public void UpdateCanExecuteState()
    {
        CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }

    public void Execute(object parameter)
    {
        _executeAction?.Invoke(parameter);

        // Raised after every run so bound buttons re-query their state.
        UpdateCanExecuteState();
    }

}
