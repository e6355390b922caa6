using System;
using System.Windows;
using System.Windows.Input;

namespace braraVio.TextModule.ViewModel.Commands
{
    /// <summary>
    /// Closes the dialog and keeps the current selection as the result.
    /// </summary>
    public class CommandInsert : ICommand
    {
        private ViewModule _vm = null;

        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal CommandInsert()
        {
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="vm">Die Klasse ViewModule</param>
        public CommandInsert(ViewModule vm)
        {
            _vm = vm;
        }

        /// <summary>
        /// Prüft, ob ein Textbaustein ausgewählt wurde
        /// </summary>
        /// <param name="parameter">Parameter, das Fenster</param>
        /// <returns>Ausgewählt/Nicht ausgewählt</returns>
        public bool CanExecute(object parameter)
        {
            // Because the button is IsDefault, pressing Enter also goes through this check.
            return _vm.SelectedItem_TextModule != null;
        }

        /// <summary>
        /// Event, zum Prüfen, ob man den Einfügen-Button klicken kann.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        /// <summary>
        /// Methode, die das Window schließt
        /// </summary>
        /// <param name="parameter">Parameter, OK-Button wurde getätigt.</param>
        public void Execute(object parameter)
        {
            if (parameter == null)
                return;

            TextModule pUS = (TextModule)parameter;

            // The selection is kept, unlike with Exit, so the caller reads the chosen snippet.
            pUS.Close();
        }
    }
}
