/*
 * Runs text recognition on all pages of the loaded image and shows the formatted text in a modal
 * window. Execute copies the OCR options from the saved application settings onto the editor,
 * subscribes to its OCRCompleted event and starts recognition. The handler stores the text on the
 * view model, opens the results window owned by the app window, and unsubscribes itself once that
 * window closes.
 */
using ImageComponents.WPF.ImgEdit;
using braraVio.DMS_DirectScanWPF.Dialogs;
using System;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class OCRImage : ICommand
    {
        private ViewModel viewModel;
        private Window showOCRResultsWindow;
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }
        public OCRImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }
        public bool CanExecute(object parameter)
        {
            return (viewModel.ImageProperties != null && !viewModel.LockAllUiElementsDuringThreadExecution);
        }
        public void Execute(object parameter)
        {
            // Language and type are stored as numbers in the settings and are cast directly to the
            // editor's enums.
            viewModel.ICImgEdit.ImageOCRLanguage = (ICImageOCRLanguages)(Properties.Settings.Default.OCRLanguage);
            viewModel.ICImgEdit.ImageOCRType = (ICImageOCRType)(Properties.Settings.Default.OCRType);
            viewModel.ICImgEdit.ImageOCRPageType = ICImageOCRPageType.ICImageOCRAllPages;
            viewModel.ICImgEdit.OCRAutoOrientation = Properties.Settings.Default.OCRAutoOrientation;
            viewModel.ICImgEdit.OCRNumericOnly = Properties.Settings.Default.OCRNumericOnly;
            viewModel.ICImgEdit.OCRBlackList = Properties.Settings.Default.OCRBlackList;
            viewModel.ICImgEdit.OCRWhiteList = Properties.Settings.Default.OCRWhiteList;

            viewModel.ActualProcessDescription = "Texterkennung";
            // The handler is added on each run and removes itself when recognition completes, so
            // repeated runs do not stack handlers as long as each run completes.
            viewModel.ICImgEdit.OCRCompleted += ICImgEdit_OCRCompleted;
            viewModel.ICImgEdit.OCRImage();
        }

        private void ICImgEdit_OCRCompleted(object sender, int PagePosition, ICImageWordList Result)
        {
            viewModel.OCRResultText = Result.ImageFormatedText;
            showOCRResultsWindow = new ShowOCRResultsWindow(viewModel);
            showOCRResultsWindow.Owner = viewModel.AppWindow;
            showOCRResultsWindow.ShowDialog();

            // Reached only after the results window closes, because ShowDialog blocks until then.
            viewModel.ICImgEdit.OCRCompleted -= ICImgEdit_OCRCompleted;
        }
    }
}
