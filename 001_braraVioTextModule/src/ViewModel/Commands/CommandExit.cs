using System;
using System.Windows.Input;

namespace braraVio.TextModule.ViewModel.Commands
{
    /// <summary>
    /// Schließt das Fenster
    /// </summary>
    public class CommandExit : ICommand
    {
        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal CommandExit()
        {
        }

        /// <summary>
        /// Methode, ob man den Button - Beenden, klicken kann.
        /// </summary>
        /// <param name="parameter">Parameter, zum Validieren.</param>
        /// <returns>True/False</returns>
        public bool CanExecute(object parameter)
        {
            // Exit is always available.
            return true;
        }

        /// <summary>
        /// Event - ausgeführt, wenn man den Beenden-Button klickt.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        /// <summary>
        /// Methode, die das Fenster schließt.
        /// </summary>
        /// <param name="parameter">Parameter, das Fenster.</param>
        public void Execute(object parameter)
        {
            if (parameter == null)
            {
                return;
            }

            TextModule pUS = (TextModule)parameter;
            ((ViewModule)pUS.DataContext).InitializeReturnValues();
            pUS.Close();
        }
    }
}
