/*
 * Loads an image or PDF chosen by the user into the editor by working on a temporary copy. If a
 * document is already open, the user must first confirm its removal. After a file is picked, the
 * editor is closed, the user temp folder is cleared, and the source is copied there under a
 * time-stamped name for the editor to display. Copy and display errors are caught and reported in
 * an error box instead of propagating.
 */
using ImageComponents.WPF.ImgEdit;
using System;
using System.IO;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class OpenLocalFile : ICommand
    {
        private ViewModel viewModel;
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public OpenLocalFile(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            return (!viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            // A confirmation is needed only when a document is open; with none loaded the file
            // dialog opens directly.
            if (viewModel.ImageProperties != null)
            {
                MessageBoxResult removeResult =
                       System.Windows.MessageBox.Show("Wollen Sie das aktuelle Dokument entfernen \nund ein neues Dokument laden?", "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);

                if (removeResult == MessageBoxResult.Cancel)
                {
                    return;
                }
            }

            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();

            // Set filter for file extension 
            dlg.Multiselect = false;
            dlg.Filter = "Supported Image Files |*.jpg;*.jpeg;*.tif;*.tiff;*.bmp;*.gif;*.png;*.cut;*.dds;*.g3;*.hdr;*.ico;*.iff;*.lbm;*.jng;*.koa;*.mng;*.pbm;*.pcd;*.pcx;*.pgm;*.ppm;*.psd;*.ras;*.sgi;*.tga;*.targa;*.wbmp;*.xbm;*.xpm;*.wmf;*.pdf";

            // Display OpenFileDialog by calling ShowDialog method 
            Nullable<bool> result = dlg.ShowDialog();

            // Get the selected file name 
            if (Convert.ToBoolean(result))
            {
                // The editor is closed only after a file was chosen, so cancelling the file dialog
                // keeps the current image.
                viewModel.ICImgEdit.Close();
                // Open document

                string UserTmpFullDirectory = System.IO.Path.Combine(viewModel.UserTmpPath, viewModel.UserTmpFolderName);

                // Get Document full fileName
                string SourceFileFullName = dlg.FileName;
                string SourceFileExtension = System.IO.Path.GetExtension(SourceFileFullName);
                // The copy keeps the source extension behind a second-resolution stamp, e.g. a
                // .png source becomes IMG_OC_ plus the 14-digit yyyyMMddHHmmss stamp plus .png in
                // the user temp folder.
                string NewFileFullName = System.IO.Path.Combine(viewModel.UserTmpPath, viewModel.UserTmpFolderName, "IMG_OC_" + DateTime.Now.ToString("yyyyMMddHHmmss") + SourceFileExtension);

                //Copy Source File to Temp File with Overwrite
                try
                {
                    // Runs before the copy, so whatever this call removes from the temp folder
                    // cannot include the new copy.
                    viewModel.CheckForUserTmpFolderAndClear();

                    // Overwrite is allowed, so a second load within the same second replaces the
                    // earlier copy of the same name.
                    File.Copy(SourceFileFullName, NewFileFullName, true);
                    viewModel.ICImgEdit.ImageFilePath = NewFileFullName;

                    viewModel.ActualProcessDescription = "Bilddaten";

                    viewModel.ICImgEdit.Display();
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Fehler beim Kopieren nach Temp Ordner:\n " + ex.Message, "Fehler",
                                                 MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
        }
    }
}
