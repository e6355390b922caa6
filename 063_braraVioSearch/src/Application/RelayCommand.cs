/*
 * Adapts two delegates to ICommand: Execute and CanExecute pass the command parameter straight to
 * the stored action and predicate.
 */
using System;
using System.Windows.Input;

namespace braraVio.Search.Application
{
    public class RelayCommand : ICommand
    {
        readonly Action<object> _action;
        readonly Func<object, bool> _canExecuteCallback;

        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Nothing else raises CanExecuteChanged, so owners must call this whenever the predicate's
        /// result may have changed.
        /// </summary>
        public void OnCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Both delegates are required, and a null for either throws ArgumentException.
        /// </summary>
        public RelayCommand(Action<object> action, Func<object, bool> canExecuteCallback)
        {
            _action = action ?? throw new ArgumentException("action can not be null");
            _canExecuteCallback = canExecuteCallback ?? throw new ArgumentException("canExecuteCallBack can not be null");
        }

        public bool CanExecute(object parameter)
        {
            return _canExecuteCallback(parameter);
        }

        public void Execute(object parameter)
        {
            _action(parameter);
        }
    }
}
