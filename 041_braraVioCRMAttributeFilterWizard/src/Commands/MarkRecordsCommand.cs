/*
 * Runs a record-marking query through a TableManager with the main view model's filter items and
 * AND flag, then writes the returned count back to the view model's MarkedCount. The constructor
 * routes the RelayCommand's execute and can-execute delegates to private methods. Failures are
 * shown in an error box and logged, not rethrown.
 */
using log4net;

using braraVio.CRM.AttributeFilterWizard.DbServer;
using braraVio.CRM.AttributeFilterWizard.UI.ViewModels;

using System;
using System.Reflection;
using System.Windows;

namespace braraVio.CRM.AttributeFilterWizard.UI.Commands {
    internal class MarkRecordsCommand : RelayCommand {
        public MarkRecordsCommand(MainViewModel mainViewModel) {
            _tableManager = new TableManager();
            _mainViewModel = mainViewModel;

            // The command parameter is ignored. Both delegates read only the view model captured
            // here.
            this.ExecuteProp = new Action<object>((x) => { MarkRecords(); });
            this.CanExecuteProp = new Predicate<object>((x) => { return this.CanExecute(); });
        }

        private readonly static ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly MainViewModel _mainViewModel;
        private readonly TableManager _tableManager;

        private void MarkRecords() {
            try {
                // If MarkRecords throws, MarkedCount keeps its previous value.
                _mainViewModel.MarkedCount = _tableManager.MarkRecords(_mainViewModel.FilterItems, _mainViewModel.AndCondition);
            } catch (Exception exc) {
                _ = MessageBox.Show(exc.Message + Environment.NewLine + exc.InnerException + Environment.NewLine + exc.StackTrace,
                                    UI.Resources.Localization.Strings.AppTitle,
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error);
                if (_log.IsErrorEnabled) _log.Error(exc.ToString());
            }
        }

        private bool CanExecute() {
            try {
                // Enabled only with at least one filter item. A null FilterItems throws, is logged
                // and disables the command.
                return _mainViewModel.FilterItems.Count > 0;
            } catch (Exception exc) {
                if (_log.IsErrorEnabled) _log.Error(exc.ToString());
                return false;
            }
        }
    }
}
