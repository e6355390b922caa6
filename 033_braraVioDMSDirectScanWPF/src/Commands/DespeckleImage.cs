/*
 * Sets the view model's process description to "Sprenkel entfernen" and then applies the edit
 * control's despeckle filter. It is enabled only while an image is loaded and the UI is not
 * locked, and WPF re-queries this state through CommandManager.RequerySuggested.
 */
using System;
using System.Windows.Input;

using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class DespeckleImage : ICommand
    {
         private ViewModel viewModel;


        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public DespeckleImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {

            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            viewModel.ActualProcessDescription = "Sprenkel entfernen";
            viewModel.ICImgEdit.FilterDespeckle();
        }
    }
}
