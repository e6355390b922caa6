/*
 * Moves the shared edit control back one page without setting a process description. It can run
 * only while an image is loaded and no background thread has locked the UI, and WPF re-queries
 * this through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;


using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class PreviousPage : ICommand
    {        
        private ViewModel viewModel;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public PreviousPage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            viewModel.ICImgEdit.PreviousPage();
        }    
    }
}
