/*
 * Saves the open image into a record's document field in two stages linked by the editor's
 * ImageSaved event. Execute optionally shows the options dialog, then subscribes a handler and
 * writes a time-stamped transfer copy to the user temp folder. When the editor reports the save,
 * the handler attaches that file to the record that was open when the image was first loaded,
 * moving to it and back if another record is current, and then unsubscribes.
 */
using braraVio.DMS_DirectScanWPF.Dialogs;
using braraVio.DMS_DirectScanWPF.Enums;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;
using System;
using System.IO;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Commands
{
    class SaveToBraravio : ICommand
    {
        private ViewModel viewModel;

        private Window saveToBraravioSettingsDialog;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public event EventHandler SaveToBraravio_Finished;

        public SaveToBraravio(ViewModel viewModel)
        {
            this.viewModel = viewModel;
        }

        void On_SaveToBraravio_Finished()
        {
            if (SaveToBraravio_Finished != null)
            {
                SaveToBraravio_Finished(this, EventArgs.Empty);
            }
        }

        public bool CanExecute(object parameter)
        {
            return (viewModel.ImageProperties != null && !viewModel.LockAllUiElementsDuringThreadExecution);
        }

        public void Execute(object parameter)
        {
            viewModel.ActualProcessDescription = "Speichern nach braraVio";

            if (Properties.Settings.Default.EnableCommandMenus)
            {
                saveToBraravioSettingsDialog = new SaveToDiscOrBraravioDialog(viewModel, "Speichern nach braraVio - Optionen");
                saveToBraravioSettingsDialog.Owner = viewModel.AppWindow;
                saveToBraravioSettingsDialog.ShowDialog();
            }
            else
            {
                viewModel.SaveToDiscOrBraravioDialogResult = DialogButtonResultEnum.OK;
            }
            if (viewModel.SaveToDiscOrBraravioDialogResult == DialogButtonResultEnum.OK)
            {
                // Subscribing before the save starts means the handler is already attached
                // whenever the editor raises ImageSaved for this save.
                viewModel.ICImgEdit.ImageSaved += WaitUntilTransSavedAndThenSaveToBraravio;
                // SaveImageTransferCopyAs also sets SaveToOrgFilePath before saving, so the path
                // is already in place when the handler reads it.
                viewModel.SaveToOrgFilePath = SaveImageTransferCopyAs();
            }
        }

        void WaitUntilTransSavedAndThenSaveToBraravio(object sender, ImageComponents.WPF.Imaging.ImageSavedOutputEventArgs e)
        {
            // The field's Parent.Parent supplies the current RecordOid, which is compared later
            // with the OID stored when the image was first opened.
            Field orgDocField = viewModel.OrgDocumentField;
            string orgRecId = orgDocField.Parent.Parent.RecordOid;
            SaveImageTransferCopyToBraravio(orgDocField, orgRecId);
            // Removed after the transfer so a later save does not repeat this transfer.
            viewModel.ICImgEdit.ImageSaved -= WaitUntilTransSavedAndThenSaveToBraravio;
        }

        string SaveImageTransferCopyAs()
        {
            viewModel.SetSelectedICEditUserProperties();
            string TmpDir = System.IO.Path.Combine(viewModel.UserTmpPath, viewModel.UserTmpFolderName);
            // Named IMG_TC_ plus the yyyyMMddHHmmss stamp, a dot and the save format's enum name.
            string FilePath = System.IO.Path.Combine(TmpDir, "IMG_TC_" + DateTime.Now.ToString("yyyyMMddHHmmss") + "." + viewModel.ICImgEdit.SaveImageFormat);
            viewModel.SaveToOrgFilePath = FilePath;
            viewModel.ICImgEdit.SaveImageAs(FilePath);
            return FilePath;
        }

        void SaveImageTransferCopyToBraravio(Field orgDocField, string actualOrgRecOID)
        {
            // The table property SaveDocumentInDatabase must exist; without it nothing is stored
            // and an error box is shown.
            if (orgDocField.Parent.Parent.Properties.IsItem("SaveDocumentInDatabase"))
            {
                //Check if record from field is the same as from when the image was initially opened

                SaveLocations orgSaveLocation;
                string ret = Convert.ToString(orgDocField.Parent.Parent.Properties["SaveDocumentInDatabase"].Value);
                // Only the text TRUE, in any case, selects database-and-file storage; any other
                // value, including an empty one, stores the file only.
                if (ret.ToUpper() == "TRUE")
                {
                    orgSaveLocation = SaveLocations.OSLDatabaseAndFile;
                }
                else
                {
                    orgSaveLocation = SaveLocations.OSLFileStored;
                }

                if (viewModel.InitialOrgRecordOID == actualOrgRecOID)
                {
                    orgDocField.SetDocument(viewModel.SaveToOrgFilePath, orgSaveLocation);
                    orgDocField.Parent.Parent.Write(OrgDbNavEnum.ORGDB_NAV_NORMAL);
                }
                else
                {
                    // Otherwise the original record is located and written, and the cursor then
                    // returns to the previously current record unless that OID is null or empty.
                    if (orgDocField.Parent.Parent.FindOid(viewModel.InitialOrgRecordOID, OrgDbNavEnum.ORGDB_NAV_NORMAL))
                    {
                        orgDocField.SetDocument(viewModel.SaveToOrgFilePath, orgSaveLocation);
                        orgDocField.Parent.Parent.Write(OrgDbNavEnum.ORGDB_NAV_NORMAL);

                        if (!string.IsNullOrEmpty(actualOrgRecOID))
                            orgDocField.Parent.Parent.FindOid(actualOrgRecOID, OrgDbNavEnum.ORGDB_NAV_NORMAL);
                    }
                    else
                    {
                        // When the original record cannot be found, nothing is stored for this
                        // image.
                        System.Windows.MessageBox.Show("Der Datensatz mit der RecordOID: " + viewModel.InitialOrgRecordOID + "\n ist nicht auffindbar.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                    }
                }
            }
            else
            {
                System.Windows.MessageBox.Show("Die Tabelleneigenschaft \"SaveDocumentInDatabase\" existiert nicht in der aktuellen Tabelle.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }
    }
}
