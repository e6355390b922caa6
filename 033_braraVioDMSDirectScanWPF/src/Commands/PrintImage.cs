/*
 * Prints the image in the shared edit control. It is enabled only while an image is loaded and the
 * UI is not locked, and WPF re-checks this through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;


using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class PrintImage : ICommand
    {
        private ViewModel viewModel;


        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public PrintImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            // These options are set again before every Print call. The printer dialog is shown,
            // the image is scaled to the best fit, the default orientation is used and annotations
            // are left out.
            viewModel.ICImgEdit.ShowPrinterSettings = true;
            viewModel.ICImgEdit.ImagePrintFitOptions = ICImagePrintOptions.FitBestSize;
            viewModel.ICImgEdit.ImagePrintOrientation = ICImagePrintOrientation.UseDefault;
            viewModel.ICImgEdit.PrintWithAnnotations = false;
            viewModel.ICImgEdit.Print();            
        }
    }
}
