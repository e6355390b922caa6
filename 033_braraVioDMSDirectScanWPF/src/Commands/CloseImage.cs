/*
 * Removes the whole open document once the user confirms in an OK/Cancel box: the editor is
 * closed, the view model's image properties are cleared and the user temp folder is cleared. WPF
 * re-evaluates the command through CommandManager.RequerySuggested.
 */
using ImageComponents.WPF.ImgEdit;
using System;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class CloseImage : ICommand
    {
        private ViewModel viewModel;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public CloseImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            // Enabled only while an image is loaded and no background work has locked the UI.
            return (viewModel.ImageProperties != null && !viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            MessageBoxResult result =
            System.Windows.MessageBox.Show("Wollen Sie das gesamte Dokument wirklich entfernen?", "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);

            // Cancel, or closing the box, leaves the document untouched.
            if (result == MessageBoxResult.OK)
            {
                viewModel.ICImgEdit.Close();

                viewModel.ClearImgEditProperties();
                viewModel.CheckForUserTmpFolderAndClear();
            }
            else if (result == MessageBoxResult.Cancel)
            {

            }
        }
    }
}
