using braraVio.TextModule.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;

namespace braraVio.TextModule.ViewModel.Commands
{
    /// <summary>
    /// bei der Auswahl der ersten ListView
    /// </summary>
    public class CommandGroupChanged : ICommand
    {
        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal CommandGroupChanged()
        {
        }

        /// <summary>
        /// Prüft, ob man auf die erste ListView klicken kann.
        /// </summary>
        /// <param name="parameter">Parameter</param>
        /// <returns>TRUE/FALSE</returns>
        public bool CanExecute(object parameter)
        {
            // The parameter is the window, so this is true whenever the binding has resolved.
            return parameter != null;
        }

        /// <summary>
        /// Event, der ausgeführt wird, bei der Auswahl der ersten ListView
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add => CommandManager.RequerySuggested += value;
            remove => CommandManager.RequerySuggested -= value;
        }

        /// <summary>
        /// Lade die Textbausteine, die zur entsprechende Gruppe gehören.
        /// </summary>
        /// <param name="parameter">Parameter</param>
        public void Execute(object parameter)
        {
            if (parameter == null)
            {
                return;
            }

            TextModule pUS = (TextModule)parameter;
            ViewModule vm = pUS.DataContext as ViewModule;

            // SelectedItem_Group is null if the group selection is ever cleared, and the lambda
            // would then throw while building the collection on the next line.
            IEnumerable<Element> listTextModule = vm.Elements.Where(p => p.GruppeID == vm.SelectedItem_Group.GruppeID);
             
            // Replacing the collection drops the snippet selection, so the previous snippet's text
            // is no longer current.
            vm.Elements_TextModule = new ObservableCollection<Model.Element>(listTextModule);

            // Setze den Editor neu zurück, ansonsten bleibt noch der letzte Wert in der
            // HtmlEditorControl hängen
            pUS.orgEditor.Value = string.Empty;
        }
    }
}
