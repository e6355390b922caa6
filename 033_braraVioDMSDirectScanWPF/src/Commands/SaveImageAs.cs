/*
 * Saves the open image under a path the user picks. When command menus are enabled in the
 * settings, an options dialog runs first, and the result it stores on the view model decides
 * whether to continue; otherwise that result is set to OK directly. The save dialog offers the
 * stored output format's extension. A typed extension that names another output format switches
 * the editor's save format, and the editor user properties are applied before SaveImageAs writes
 * the file.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using Application = System.Windows.Application;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class SaveImageAs : ICommand
    {
        private ViewModel viewModel;
        private Window saveImageAsSettingsDialog;

        public event EventHandler CanExecuteChanged
        {
            add { System.Windows.Input.CommandManager.RequerySuggested += value; }
            remove { System.Windows.Input.CommandManager.RequerySuggested -= value; }
        }

        private Thread m_ScannerThread = null;
        private static readonly object m_Locker = new object();

        public SaveImageAs(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        public bool CanExecute(object parameter)
        {
            return (viewModel.ImageProperties != null && !viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            // Returns without a message when the editor reports no file properties.
            if (viewModel.ICImgEdit.ImageFileProperties == null) return;

            if (Properties.Settings.Default.EnableCommandMenus)
            {
                saveImageAsSettingsDialog = new Dialogs.SaveToDiscOrBraravioDialog(viewModel, "Speichern unter - Optionen");
                saveImageAsSettingsDialog.Owner = Application.Current.MainWindow;
                saveImageAsSettingsDialog.ShowDialog();
            }
            else
            {
                viewModel.SaveToDiscOrBraravioDialogResult = Enums.DialogButtonResultEnum.OK;
            }
            if (viewModel.SaveToDiscOrBraravioDialogResult == Enums.DialogButtonResultEnum.OK)
            {
                Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();

                // The stored numeric setting is cast to the output format enum, and its name
                // serves as both filter pattern and default extension.
                string tmpSaveFormat = ((ImageComponents.WPF.ImgEdit.ICImageOutputFormat)Convert.ToInt32(Properties.Settings.Default.ICEditSaveImageFormat)).ToString();

                dlg.Filter = "Chosen Extension (*." + tmpSaveFormat + "*)|*." + tmpSaveFormat + "*";
                dlg.DefaultExt = tmpSaveFormat;
                dlg.AddExtension = true;
                dlg.OverwritePrompt = true;

                if (dlg.ShowDialog() == true)
                {
                    if (dlg.FileName != "")
                    {
                        // A different typed extension that names an output format is set as the
                        // format; one that names none is left alone.
                        if (dlg.DefaultExt != System.IO.Path.GetExtension(dlg.FileName).ToUpper().Replace(".", string.Empty))
                        {
                            ImageComponents.WPF.ImgEdit.ICImageOutputFormat tmpTypedFormat;
                            // Matching ignores case after the dot is stripped, e.g. typing
                            // report.png while another format is the default tries to parse PNG.
                            if (Enum.TryParse(System.IO.Path.GetExtension(dlg.FileName).ToUpper().Replace(".", string.Empty), true, out tmpTypedFormat))
                                viewModel.ICImgEdit.SaveImageFormat = tmpTypedFormat;
                        }
                        // Persists the application settings; the typed format is set only on the
                        // editor and is not written into the settings.
                        Properties.Settings.Default.Save();
                    }

                    // Applies the editor's user save properties right before the write, after any
                    // typed format was set.
                    viewModel.SetSelectedICEditUserProperties();
                    viewModel.ActualProcessDescription = "Speichern unter";
                    viewModel.ICImgEdit.SaveImageAs(dlg.FileName.ToString());

                    string tmpSourceImageFileFullName = viewModel.ICImgEdit.ImageFilePath;
                }
            }
        }
    }
}
