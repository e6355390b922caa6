using braraVio.TextModule.ViewModel;
using braraVio.TextModule;
using braraVio.CRM.HtmlEditor;
using System;
using System.Windows.Input;

namespace braraVio.TextModule.ViewModel.Commands
{
    /// <summary>
    /// Shows the selected snippet in the editor, either as HTML or as plain text.
    /// </summary>
    public class CommandDisplay : ICommand
    {
        private ViewModule _vm = null;

        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal CommandDisplay()
        {
            
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="vm">Die ViewModule-Klasse</param>
        public CommandDisplay(ViewModule vm)
        {
            _vm = vm;
        }

        /// <summary>
        /// Abfrage, ob das Programm ausgeführt werden kann.
        /// </summary>
        /// <param name="parameter">Parameter, das Fenster</param>
        /// <returns>true/false</returns>
        public bool CanExecute(object parameter)
        {
            // Re-evaluated on CommandManager.RequerySuggested. Clicking an empty spot does not
            // disable the command until that requery happens.
            return _vm.SelectedItem_TextModule != null;
        }

        /// <summary>
        /// Event, zum Prüfen, ob ein Textbaustein in der ListView ausgewählt ist.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        /// <summary>
        /// Methode, die das Anzeigen vom Text steuert.
        /// </summary>
        /// <param name="parameter">Parameter, das Fenster</param>
        public void Execute(object parameter)
        {
            if (parameter == null)
            {
                return;
            }

            TextModule pUS = (TextModule)parameter;

            // Shows plain text when there is no licence, or when stripping changed nothing, so
            // text without markup never uses the HTML editor.
            if (_vm.IsFeatureCodeValid == false || _vm.PlainText == _vm.Text)
            {
                pUS.orgEditor.IsPlainText = true;
                pUS.orgEditor.PlainText = _vm.PlainText;
            }
            else
            {
                pUS.orgEditor.IsPlainText = false;
                pUS.orgEditor.HtmlText = _vm.Text;
            }
        }
    }
}
