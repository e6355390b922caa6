using System;
using System.Windows.Input;

namespace braraVio.CRM.AttributeFilterWizard.UI.Commands {
    /// <summary>
    /// Base class of the wizard's commands: the derived command hands its work and its condition
    /// to ExecuteProp and CanExecuteProp. WPF asks again for the condition whenever its command
    /// manager suggests it (after input or focus changes).
    /// </summary>
    internal class RelayCommand : ICommand {
        protected Action<object> ExecuteProp { get; set; }
        protected Predicate<object> CanExecuteProp { get; set; }

        public event EventHandler CanExecuteChanged {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter) {
            return CanExecuteProp == null || CanExecuteProp(parameter);
        }

        public void Execute(object parameter) {
            ExecuteProp?.Invoke(parameter);
        }
    }
}
