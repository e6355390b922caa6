/*
 * Scans pages from the configured source into the editor and renames the result afterwards.
 * Execute checks that a source is chosen and present in ScannerSources, opening the scanner
 * settings when it is not, and offers to discard the open image if its format differs from the
 * scan format. It then applies the scan user properties, saves the current image synchronously and
 * starts acquisition. The ScanFinished handler renames the scanned file, stamps metadata on pages
 * with no equipment model and raises ScanFromSource_Finished.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    public class ScanFromSource : ICommand
    {
        private ViewModel viewModel;
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public event EventHandler ScanFromSource_Finished;

        public ScanFromSource(ViewModel viewModel)
        {
            this.viewModel = viewModel;
            // Subscribed here instead of in Execute, so the handler stays attached for every scan
            // and is never removed.
            viewModel.ICImgScan.ScanFinished += ScanFromSource_ICImgScan_ScanFinished;
        }

        void On_ScanFromSource_Finished()
        {
            if (ScanFromSource_Finished != null)
            {
                ScanFromSource_Finished(this, EventArgs.Empty);
            }
        }

        public bool CanExecute(object parameter)
        {
            return (!viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            // With command menus enabled, ScanFromSourceDialogResult keeps its current value;
            // otherwise it is forced to OK.
            if (Properties.Settings.Default.EnableCommandMenus)
            {
            }
            else
            {
                viewModel.ScanFromSourceDialogResult = Enums.DialogButtonResultEnum.OK;
            }

            //Check if ICImgScan.ActiveSourceName exists
            if (Properties.Settings.Default.ActiveSourceName == "")
            {
                System.Windows.MessageBox.Show("Keine Scannerquelle gewählt.\nBitte wählen Sie eine aktive Scannerquelle aus der Auswahlliste in den Einstellungen.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                viewModel.OpenScannerSettings.Execute(null);
                // Rechecked after the modal settings dialog closes; if there is still no source,
                // the scan is cancelled.
                if (Properties.Settings.Default.ActiveSourceName == "")
                {
                    viewModel.ScanFromSourceDialogResult = Enums.DialogButtonResultEnum.Abbrechen;
                }
            }
            // This check only opens the settings and leaves the dialog result as it is, so the
            // scan still proceeds if the result is OK.
            if (!viewModel.ScannerSources.Contains(Properties.Settings.Default.ActiveSourceName))
            {
                System.Windows.MessageBox.Show("Die gewählte Scannerquelle ist nicht aktiv.\nBitte wählen Sie eine aktive Scannerquelle aus der Auswahlliste in den Einstellungen.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                viewModel.OpenScannerSettings.Execute(null);
            }

            if (viewModel.ScanFromSourceDialogResult == Enums.DialogButtonResultEnum.OK)
            {
                if (viewModel.ICImgEdit.ImageFileProperties != null)
                {
                    // Formats are compared by their enum names across the edit and scan enums, and
                    // an open image whose format reads UNKNOWN counts as no conflict.
                    if (viewModel.ICImgEdit.ImageFileProperties.ImageFormat.ToString() != ((ImageComponents.WPF.ImgScan.ICImageOutputFormat)Properties.Settings.Default.ImageFormat).ToString() &&
                        viewModel.ICImgEdit.ImageFileProperties.ImageFormat.ToString() != "UNKNOWN")
                    {
                        MessageBoxResult result =
                        System.Windows.MessageBox.Show(string.Format("Das zu scannende Format ({0}) stimmt nicht mit dem momentanen Bild Format ({1}) überein und ist nicht kompatibel, soll das aktuelle Bild entfernt und im dem neuen Format({0}) gescannt werden?",
                        ((ImageComponents.WPF.ImgScan.ICImageOutputFormat)Properties.Settings.Default.ImageFormat).ToString(), viewModel.ICImgEdit.ImageFileProperties.ImageFormat.ToString()), "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);

                        // OK discards the current image the same way CloseImage does; Cancel stops
                        // the scan.
                        if (result == MessageBoxResult.OK)
                        {
                            viewModel.ICImgEdit.Close();

                            viewModel.ClearImgEditProperties();
                            viewModel.CheckForUserTmpFolderAndClear();
                        }
                        else if (result == MessageBoxResult.Cancel)
                        {
                            return;
                        }
                    }
                }
                viewModel.SetSelectedICScanUserProperties();

                try
                {
                    viewModel.ActualProcessDescription = "Scannen";
                    // Asynchronous work is off for this save, so the save runs within this call
                    // before acquisition starts, and it is switched back on afterwards.
                    viewModel.ICImgEdit.EnableAsynchronousWork = false;
                    viewModel.ICImgEdit.SaveImage();
                    viewModel.ICImgEdit.EnableAsynchronousWork = true;

                    viewModel.ICImgScan.Acquire();

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Fehler beim Scannen:\n " + ex.Message, "Fehler",
                                                 MessageBoxButton.OK, MessageBoxImage.Error);
                }
                finally
                {
                }
            }
        }

        void ScanFromSource_ICImgScan_ScanFinished(object sender, ImageComponents.WPF.Imaging.ImgScan.ScanEventArgs e)
        {
            string ImageFilePath = viewModel.ICImgEdit.ImageFilePath;
            string ImgParentDir = System.IO.Path.GetDirectoryName(ImageFilePath);
            string ImgFileName = System.IO.Path.GetFileNameWithoutExtension(ImageFilePath);
            string ImgFileExtension = System.IO.Path.GetExtension(ImageFilePath);

            // Only a file whose name contains RenameMe is renamed, e.g. RenameMe.tif becomes
            // IMG_SC_ plus the yyyyMMddHHmmss stamp plus .tif in the same folder; other names stay
            // as they are.
            if (ImgFileName.Contains("RenameMe"))
            {
                try
                {
                    string TimeStamp;
                    TimeStamp = DateTime.Now.ToString("yyyyMMddHHmmss");
                    File.Move(ImageFilePath, System.IO.Path.Combine(ImgParentDir, "IMG_SC_" + TimeStamp) + ImgFileExtension);
                    // The editor is pointed at the new name and redisplayed, because the old path
                    // no longer exists after the move.
                    viewModel.ICImgEdit.ImageFilePath = System.IO.Path.Combine(ImgParentDir, "IMG_SC_" + TimeStamp + ImgFileExtension);
                    viewModel.ICImgEdit.Display();
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Fehler beim Umbenennen in Temp Ordner:\n " + ex.Message, "Fehler",
                                                 MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
            // Runs whether the rename was skipped, succeeded or failed.
            SetImageMetaData();
            On_ScanFromSource_Finished();
        }

        private void SetImageMetaData()
        {
            // Pages are visited by setting Page, so the current page is remembered here and
            // restored after the loop.
            int CurrentPage = viewModel.ICImgEdit.Page;
            for (int i = 0; i < viewModel.ICImgEdit.PageCount; i++)
            {
                viewModel.ICImgEdit.Page = i;
                // Only pages with an empty EquipmentModel are stamped, so existing metadata is
                // kept; a null ImagePageMetaData skips the page.
                if (viewModel.ImagePageMetaData != null && viewModel.ImagePageMetaData.EquipmentModel == string.Empty)
                {
                    viewModel.ImagePageMetaData.DateTimeDigitized = DateTime.Now;
                    viewModel.ImagePageMetaData.SoftwareUsed = "braraVio DMS Direct Scan 2.0";
                    viewModel.ImagePageMetaData.EquipmentModel = viewModel.ICImgScan.ActiveSourceName.ToString();
                    viewModel.ImagePageMetaData.DocumentName = viewModel.ImageProperties.ImageFileName;
                    viewModel.ICImgEdit.ImagePageMetadata = viewModel.ImagePageMetaData;

                    // The demo annotation is burned onto the page when the database reports OSDDS7
                    // as false.
                    if (!viewModel.OrgApplication.Database["OSDDS7"])
                    {
                        viewModel.BurnDemoAnnotation(viewModel.ICImgEdit.Page);
                    }
                }
            }
            viewModel.ICImgEdit.Page = CurrentPage;
        }
    }
}
