/*
 * Saves the selected pages of the open image to the output folder named in the application
 * settings, with no dialog. Execute turns the stored page range into page numbers against the page
 * count and copies format, compression, page options, JPEG quality, and the PNG and PDF flags onto
 * the editor. It then builds a time-stamped file name, calls SaveImageAs and records that path on
 * the view model.
 */
using System.Collections.Generic;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class SaveImage : ICommand
    {
        private ViewModel viewModel;

        public event System.EventHandler CanExecuteChanged
        {
            add { System.Windows.Input.CommandManager.RequerySuggested += value; }
            remove { System.Windows.Input.CommandManager.RequerySuggested -= value; }
        }
        public SaveImage(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }
        public bool CanExecute(object parameter)
        {
            return (viewModel.ImageProperties != null && !viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            List<int> pageRange = new List<int>();

            pageRange = viewModel.GetPageRange(Properties.Settings.Default.ICEditSavePageRange, viewModel.ICImgEdit.PageCount);

            // The output folder replaces the editor's ImageFilePath, and the file name below is
            // joined to it by plain concatenation, so the setting must end with its own path
            // separator.
            viewModel.ICImgEdit.ImageFilePath = Properties.Settings.Default.ICEditSaveImageOutputPath;

            viewModel.ICImgEdit.SaveImageFormat = (ImageComponents.WPF.ImgEdit.ICImageOutputFormat)System.Convert.ToInt32(Properties.Settings.Default.ICEditSaveImageFormat);
            viewModel.ICImgEdit.SaveImageCompression = (ImageComponents.WPF.ImgEdit.ICImageCompression)System.Convert.ToInt32(Properties.Settings.Default.ICEditSaveImageCompression);
            viewModel.ICImgEdit.SavePageOptions = (ImageComponents.WPF.ImgEdit.ICImageSavePageOptions)System.Convert.ToInt32(Properties.Settings.Default.ICEditSavePageOptions);
            viewModel.ICImgEdit.SaveJPGQuality = Properties.Settings.Default.ICEditSaveJPGQuality;
            viewModel.ICImgEdit.SavePageRange = pageRange;

            viewModel.ICImgEdit.SavePNGFlags = (ImageComponents.WPF.ImgEdit.ICPNGImageFlags)(System.Convert.ToInt32(Properties.Settings.Default.ICEditSavePNGFlags));
            viewModel.ICImgEdit.SavePDFAsSearchable = Properties.Settings.Default.ICEditSavePDFAsSearchable;

            // The extension is the name of the output format enum value, e.g. IMG_ plus the
            // yyyyMMddHHmmss stamp plus a dot and that name.
            string ImageFilePath = viewModel.ICImgEdit.ImageFilePath + "IMG_" + System.DateTime.Now.ToString("yyyyMMddHHmmss") + "." + viewModel.ICImgEdit.SaveImageFormat;

            viewModel.ICImgEdit.SaveImageAs(ImageFilePath);

            viewModel.SaveToOrgFilePath = ImageFilePath;
        }
    }
}
