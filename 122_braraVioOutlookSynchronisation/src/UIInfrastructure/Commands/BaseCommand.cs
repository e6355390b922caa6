using System;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands
{
    /// <summary>
    /// Base command class, which allows to register a lambda/action for Execute(object parameter) in the event of CanExecute => return true;
    /// </summary>
    public class BaseCommand : ICommand
    {
        /// <summary>
        /// Forwards to the WPF CommandManager, so requery happens on its schedule rather than being
        /// raised by this class.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        public Action<object> ExecuteCallback { get; set; }

        public Predicate<object> CanExecuteCallback { get; set; }

        /// <summary>
        /// Returns false without a callback; a null CanExecuteCallback throws instead.
        /// </summary>
        public bool CanExecute(object parameter) => ExecuteCallback != null && CanExecuteCallback(parameter);

        /// <summary>
        /// Does not check CanExecute; callers must do that if they need it.
        /// </summary>
        public void Execute(object parameter) => ExecuteCallback(parameter);

        /// <summary>
        /// The predicate that a derived command hands to CanExecuteCallback.
        /// </summary>
        protected virtual bool CanExecuteSubscriber(object parameter) => true;
    }
}
