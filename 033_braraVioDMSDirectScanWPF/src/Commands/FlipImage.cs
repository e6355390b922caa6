/*
 * Sets the process description to "Umdrehen" and then flips the image in the shared edit control.
 * It can run only while an image is loaded and the UI is not locked for a background thread, and
 * WPF re-checks this through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;

using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class FlipImage : ICommand
    {
        private ViewModel viewModel;


        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public FlipImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            viewModel.ActualProcessDescription = "Umdrehen";
            viewModel.ICImgEdit.Flip();
        }
    }
}
