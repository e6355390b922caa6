/*
 * Opens the scanner settings dialog modally, owned by the application window, whenever no
 * background work locks the UI. Execute blocks until the dialog closes, so a caller can read
 * settings changed in the dialog as soon as Execute returns.
 */
using System;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class OpenScannerSettings : ICommand
    {
        private ViewModel viewModel;
        private System.Windows.Window scannerSettingsDialog;

        public event EventHandler CanExecuteChanged
        {
            add { System.Windows.Input.CommandManager.RequerySuggested += value; }
            remove { System.Windows.Input.CommandManager.RequerySuggested -= value; }
        }

        public OpenScannerSettings(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            return (!viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            // A new dialog instance is built on each run.
            scannerSettingsDialog = new Dialogs.ScannerSettingsDialog(viewModel);
            scannerSettingsDialog.Owner = viewModel.AppWindow;
            scannerSettingsDialog.ShowDialog();
        }
    }
}
