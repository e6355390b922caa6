using System;
using System.Windows.Input;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// ICommand whose behaviour comes entirely from two settable delegates. A missing predicate
    /// means the command can always execute, and a missing action makes Execute do nothing.
    /// CanExecuteChanged fires only when RaiseCanExecuteChanged is called, so a command whose
    /// predicate reads changing state stays stale for bound controls until someone calls that
    /// method.
    /// </summary>
    public sealed class RelayCommand : ICommand
    {
        public RelayCommand()
        {
        }

        /// <summary>
        /// Leaves CanExecuteCallback null, so CanExecute returns true.
        /// </summary>
        public RelayCommand(Action<object> execute)
        {
            ExecuteCallback = execute;
        }

        public RelayCommand(Predicate<object> canExecute, Action<object> execute)
        {
            CanExecuteCallback = canExecute;
            ExecuteCallback = execute;
        }

        public Action<object> ExecuteCallback { get; set; }
        public Predicate<object> CanExecuteCallback { get; set; }

        /// <summary>
        /// The callbacks are read at call time, so replacing them later takes effect at once.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            if (CanExecuteCallback == null)
            {
                return true;
            }

            return CanExecuteCallback(parameter);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId = "System.EventHandler.Invoke(System.Object,System.EventArgs)",
            Justification = "The lifetime of this command correlates with the lifetime of the application")]
        public event EventHandler CanExecuteChanged;

        public void Execute(object parameter)
        {
            // A null action makes execution a silent no-op even though CanExecute may have
            // returned true.
            if (ExecuteCallback == null) return;
            ExecuteCallback(parameter);
        }

        /// <summary>
        /// The handler is copied to a local before the null check.
        /// </summary>
        public void RaiseCanExecuteChanged()
        {
            EventHandler handler = CanExecuteChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
