using System;
using System.Windows.Input;

namespace braraVio.Preview.Commands
{
    /// <summary>
    /// Opens the document of the list entry handed in as the command parameter with its program
    /// (the entry's DoVerb).
    /// </summary>
    public class OpenCommand : ICommand
    {
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            var document = parameter as IViewModelBase;
            return document != null && document.SizeInBytes > 0 && document.PreviewAllowed;
        }

        public void Execute(object parameter)
        {
            ((IViewModelBase)parameter).DoVerb();
        }
    }
}
