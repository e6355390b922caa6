/*
 * Wraps an execute delegate and an optional can-execute predicate as a WPF ICommand; without a
 * predicate the command can always run, and Execute simply calls the delegate.
 */
using System;
using System.Windows.Input;

namespace braraVio.Common.Windows.Input
{
    /// <summary>
    /// A command that hands Execute and CanExecute to delegates. CanExecuteChanged is raised
    /// through <see cref="OnCanExecuteChanged"/> and on the CommandManager's requery.
    /// </summary>
    public class RelayCommand : ICommand
    {
        private readonly Action<object> _execute;
        private readonly Func<object, bool> _canExecute;

        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
        }

        private EventHandler _canExecuteChanged;

        public event EventHandler CanExecuteChanged
        {
            // Each handler is kept in the private delegate and also subscribed to
            // CommandManager.RequerySuggested, so both OnCanExecuteChanged and WPF's requery reach
            // it; remove must undo both subscriptions.
            add { _canExecuteChanged += value; CommandManager.RequerySuggested += value; }
            remove { _canExecuteChanged -= value; CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter) => _canExecute?.Invoke(parameter) ?? true;

        public void Execute(object parameter) => _execute(parameter);

        public void OnCanExecuteChanged() => _canExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}
