/*
 * Sets the view model's process description to "Entzerren" and then deskews the image in the
 * shared edit control. It can run only while an image is loaded and the UI is not locked for a
 * background thread, and WPF re-checks that state through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;

using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class DeskewImage : ICommand
    {
        private ViewModel viewModel;


        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public DeskewImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            viewModel.ActualProcessDescription = "Entzerren";
            viewModel.ICImgEdit.DeskewImage();
        }
    }
}
