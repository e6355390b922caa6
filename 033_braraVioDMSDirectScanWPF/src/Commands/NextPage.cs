/*
 * Moves the shared edit control to its next page without setting a process description. It is
 * enabled only while an image is loaded and the UI is not locked for a background thread, and WPF
 * re-checks this through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;


using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class NextPage : ICommand
    {
        private ViewModel viewModel;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public NextPage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            viewModel.ICImgEdit.NextPage();
        }
    }
}
