/*
 * Opens the image properties dialog for the shared view model as a modal window. It is enabled
 * only while an image is loaded and the UI is not locked.
 */
using braraVio.Interop.Extensions;

using System;
using System.Windows;
using System.Windows.Input;

using braraVio.DMS_DirectScanWPF.Dialogs;


namespace braraVio.DMS_DirectScanWPF.Commands
{
    class ShowImageProps : ICommand
    {
        private ViewModel viewModel;
        private Window showImagePropsWindow;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public ShowImageProps(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            return (viewModel.ImageProperties != null) && !viewModel.LockAllUiElementsDuringThreadExecution;
        }

        public void Execute(object parameter)
        {
            // A new window is built on each call and owned by the view model's application window.
            // ShowDialog blocks until the window closes, and the field keeps only the latest
            // instance.
            showImagePropsWindow = new ShowImagePropsWindow(viewModel); 
            showImagePropsWindow.Owner = viewModel.AppWindow;
            showImagePropsWindow.ShowDialog();
        }
    }
}
