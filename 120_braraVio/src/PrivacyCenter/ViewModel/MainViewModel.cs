/*
 * View model behind a privacy maintenance window for the host application's database. It lists
 * candidate records in five grids (delete, external files, clean-up, blacklist, classify), lets
 * the user act on the selected rows, and edits the retention settings. Each list loader builds a
 * SQL query, writes the grid's mode into the matching Run button's Tag and calls DataGridFill; the
 * Run and Refresh handlers later read that Tag back, so a list must be loaded before its Run or
 * Refresh acts on it. Database work uses short-lived SqlConnections on a connection string derived
 * from the host's, with each write in its own transaction. Settings live in the host's persist
 * variables and table properties. Long runs share CountToDo, CountToBeDone and the status progress
 * bar.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Media;
using System.ComponentModel;
using System.Windows.Threading;
using Microsoft.Win32;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using braraVio.PrivacyCenter.View;

namespace braraVio.PrivacyCenter.ViewModel
{
    /// <summary>
    /// Grid rows follow a shared column layout that the handlers read by index. Column 0 is the
    /// source table name, 1 the record OID and 2 the record ID. The blacklist query adds the
    /// blacklist ID at 3, and the call-log summary puts its count text at 3. The external-file list
    /// instead has the file path at 0 and a result text at 1.
    /// </summary>
    public class MainViewModel : INotifyPropertyChanged
    {
        #region Constants
        /// <summary>
        /// Caps setting names at 30 characters before they are looked up or created as persist
        /// variables or table properties, so a 35-character name is stored under its first 30. The
        /// same constant also supplies the 30 used as Connection Timeout in GetSqlConnectionString
        /// and as the default command timeout in ReadSettings.
        /// </summary>
        private const int _maxStringLength = 30;
        /// <summary>
        /// Wrapped around table names when GetSQLTableRelationForbraraVioTable rewrites relation
        /// expressions. Only the exact quoted identifier is replaced, so "A" is not touched inside
        /// "AB".
        /// </summary>
        private const string _quote = "\"";
        /// <summary>
        /// Log folder for external-file deletions, relative to the database folder.
        /// DeleteExternalFilesInForm also spells this path out literally when it names its log
        /// files, so both places must change together.
        /// </summary>
        private const string _deleteExternalFileLogDir = "\\Logs\\DeleteExternalFiles";
        #endregion

        #region Variables
        public braraVio.Interop.Data.Application orgApplication;   //! the braraVio application object
        public braraVio.Interop.DbServer.Database orgDatabase; //! the braraVio database object 
        /// <summary>
        /// Derived once in the constructor by GetSqlConnectionString; every SqlConnection in this
        /// class opens with it.
        /// </summary>
        public string _orgDatabaseConnectionString; //! the ConnectionString for the braraVio database
        /// <summary>
        /// Parent folder of the database file; the external-file log folder is created beneath it.
        /// </summary>
        public string _orgDatabaseFolderPath; //! the folder of the braraVio database

        /// <summary>
        /// The window whose named controls the handlers read and change directly. The constructor
        /// does not set it, so the creator must assign it before any command, list loader or
        /// WriteSettings runs.
        /// </summary>
        public MainWindow Formular { get; set; }

        private int _countToDo;
        private int _countToBeDone;
        /// <summary>
        /// Gate returned by every command's CanExecute predicate; the constructor sets it to true
        /// only after the settings have been read.
        /// </summary>
        private bool _canExecute;
        /// <summary>
        /// Result of the latest load for each tab. DataGridFill replaces the matching table each
        /// time that tab's list is loaded.
        /// </summary>
        private DataTable _candidateDelete;
        private DataTable _candidateExternal;
        private DataTable _candidateClean;
        private DataTable _candidateBlacklist;
        private DataTable _candidateClassify;
        /// <summary>
        /// Number of call-log rows found by the last DeleteTelefonListe. DeleteRun uses it as the
        /// progress total before deleting.
        /// </summary>
        private int _countTelephoneMessages = 0;

        //Commands
        private ICommand _deleteAdressenButtonCommand;
        /// <summary>
        /// Each command field is created once in the constructor and exposed through a public
        /// property of the same name without the underscore.
        /// </summary>
        private ICommand _deleteRechnungenButtonCommand;
        private ICommand _deleteTelefonListeButtonCommand;
        private ICommand _deleteVorgaengeButtonCommand;
        private ICommand _deleteAktivitaetenButtonCommand;
        private ICommand _deletePGM22000_MitarbeiterPlanungButtonCommand; 
        private ICommand _deleteRefreshButtonCommand;
        private ICommand _deleteRunButtonCommand;
        private ICommand _externalLoadButtonCommand;
        private ICommand _externalRemoveInSQLButtonCommand;
        private ICommand _externalOpenLogFolderButtonCommand;
        private ICommand _externalDeleteButtonCommand;
        private ICommand _externalRefreshButtonCommand;
        private ICommand _cleanAdressenButtonCommand;
        private ICommand _cleanAnsprechpartnerButtonCommand;
        private ICommand _cleanMitarbeiterButtonCommand;
        private ICommand _cleanRefreshButtonCommand;
        private ICommand _cleanRunButtonCommand;
        private ICommand _blacklistAdressenButtonCommand;
        private ICommand _blacklistAnsprechpartnerButtonCommand;
        private ICommand _blacklistRefreshButtonCommand;
        private ICommand _blacklistRunButtonCommand;
        private ICommand _classifyNatuerlichePersonButtonCommand;
        private ICommand _classifyJuristischePersonButtonCommand;
        private ICommand _classifyAndereButtonCommand;
        private ICommand _classifyRefreshButtonCommand;
        private ICommand _classifyRunButtonCommand;
        private ICommand _dSGVOFeldKonfigurationenButtonCommand;
        private ICommand _settingApplyButtonCommand;
        private ICommand _settingRestoreButtonCommand;
        private ICommand _exitButtonCommand;
        private ICommand _selectedItemDoubleClickCommand;
        private ICommand _markSelectedItemsButtonCommand;

        // Persisted Vars
        private int _persisVarPrivacyDeleteAddressActiMonths;
        /// <summary>
        /// Each private field backs a notifying property for the settings page, while its public
        /// Saved twin keeps the value as last read by ReadSettings. The address, invoice and
        /// call-log info texts quote the Saved value, but the queries use the current one.
        /// </summary>
        public int PersisVarPrivacyDeleteAddressActiMonthsSaved;

        private int _persisVarPrivacyDeleteAddressInvoMonths;
        public int PersisVarPrivacyDeleteAddressInvoMonthsSaved;

        private int _persisVarPrivacyDeleteAddressPrjIMonths;
        public int PersisVarPrivacyDeleteAddressPrjIMonthsSaved;

        private int _persisVarPrivacyDeleteAddressAddIMonths;
        public int PersisVarPrivacyDeleteAddressAddIMonthsSaved;

        private int _persisVarPrivacyDeleteProcessMonths;
        public int PersisVarPrivacyDeleteProcessMonthsSaved;

        private int _persisVarPrivacyDeleteActivityMonths;
        public int PersisVarPrivacyDeleteActivityMonthsSaved;

        private int _persisVarPrivacyDeletePersonalplanungMonths;
        public int PersisVarPrivacyDeletePersonalplanungMonthsSaved;

        private bool _persisVarPELDEVEX_CleanCallLog;
        public bool PersisVarPELDEVEX_CleanCallLogSaved;

        /// <summary>
        /// Kept as text because it is read and written as text. DeleteTelefonListe and DeleteRun
        /// turn it into a day count with Convert.ToInt32, so "30" becomes a cutoff 30 days before
        /// today.
        /// </summary>
        private string _persisVarPELDEVEX_CleanCallLogAfterDays;
        public string PersisVarPELDEVEX_CleanCallLogAfterDaysSaved;

        /// <summary>
        /// These four flags are stored as text properties on host tables instead of as persist
        /// variables; see ReadTableSetting and WriteTableSetting.
        /// </summary>
        private bool _tablePropAdressenPrivacyAskForCleaning;
        public bool TablePropAdressenPrivacyAskForCleaningSaved;

        private bool _tablePropAnsprechpartnerPrivacyAskForCleaning;
        public bool TablePropAnsprechpartnerPrivacyAskForCleaningSaved;

        private bool _tablePropMitarbeiterPrivacyAskForCleaning;
        public bool TablePropMitarbeiterPrivacyAskForCleaningSaved;

        private bool _tablePropAdressenRegKarteDSVerfuegbarkeit;
        public bool TablePropAdressenRegKarteDSVerfuegbarkeitSaved;

        private bool _persVarBlacklistActivated;
        public bool PersVarBlacklistActivatedSaved;

        /// <summary>
        /// Seconds assigned to CommandTimeout in DataGridFill and in the stored-procedure helpers.
        /// </summary>
        private int _persisVarPrivacyCommandTimeout;
        public int PersisVarPrivacyCommandTimeoutSaved;

        #endregion

        #region Constructor
        /// <summary>
        /// Wires each command to its handler, with every command gated on _canExecute, then derives
        /// the database state from the host application. The order matters. orgDatabase must be set
        /// before the folder path, the connection string and ReadSettings use it. CanExecute is set
        /// last, so the predicates return false until the settings are loaded. Formular stays null
        /// here.
        /// </summary>
        public MainViewModel(braraVio.Interop.Data.Application pApplication)
        {
            // Button Commands
            _deleteAdressenButtonCommand = new RelayCommand(DeleteAdressen, param => _canExecute);
            _deleteRechnungenButtonCommand = new RelayCommand(DeleteRechnungen, param => _canExecute);
            _deleteTelefonListeButtonCommand = new RelayCommand(DeleteTelefonListe, param => _canExecute);
            _deleteVorgaengeButtonCommand = new RelayCommand(DeleteVorgaenge, param => _canExecute);
            _deleteAktivitaetenButtonCommand = new RelayCommand(DeleteAktivitaeten, param => _canExecute);
            _deletePGM22000_MitarbeiterPlanungButtonCommand = new RelayCommand(DeletePGM22000_MitarbeiterPlanung, param => _canExecute);
            _deleteRefreshButtonCommand = new RelayCommand(DeleteRefresh, param => _canExecute);
            _deleteRunButtonCommand = new RelayCommand(DeleteRun, param => _canExecute);

            _externalLoadButtonCommand = new RelayCommand(ExternalLoad, param => _canExecute);
            _externalRemoveInSQLButtonCommand = new RelayCommand(ExternalRemoveInSQL, param => _canExecute);
            _externalOpenLogFolderButtonCommand = new RelayCommand(ExternalOpenLogFolder, param => _canExecute);
            _externalDeleteButtonCommand = new RelayCommand(ExternalDelete, param => _canExecute);
            _externalRefreshButtonCommand = new RelayCommand(ExternalRefresh, param => _canExecute);

            _cleanAdressenButtonCommand = new RelayCommand(CleanAdressen, param => _canExecute);
            _cleanAnsprechpartnerButtonCommand = new RelayCommand(CleanAnsprechpartner, param => _canExecute);
            _cleanMitarbeiterButtonCommand = new RelayCommand(CleanMitarbeiter, param => _canExecute);
            _cleanRefreshButtonCommand = new RelayCommand(CleanRefresh, param => _canExecute);
            _cleanRunButtonCommand = new RelayCommand(CleanRun, param => _canExecute);

            _blacklistAdressenButtonCommand = new RelayCommand(BlacklistAdressen, param => _canExecute);
            _blacklistAnsprechpartnerButtonCommand = new RelayCommand(BlacklistAnsprechpartner, param => _canExecute);
            _blacklistRefreshButtonCommand = new RelayCommand(BlacklistRefresh, param => _canExecute);
            _blacklistRunButtonCommand = new RelayCommand(BlacklistRun, param => _canExecute);

            _classifyNatuerlichePersonButtonCommand = new RelayCommand(ClassifyNatuerlichePerson, param => _canExecute);
            _classifyJuristischePersonButtonCommand = new RelayCommand(ClassifyJuristischePerson, param => _canExecute);
            _classifyAndereButtonCommand = new RelayCommand(ClassifyAndere, param => _canExecute);
            _classifyRefreshButtonCommand = new RelayCommand(ClassifyRefresh, param => _canExecute);
            _classifyRunButtonCommand = new RelayCommand(ClassifyRun, param => _canExecute);

            _dSGVOFeldKonfigurationenButtonCommand = new RelayCommand(DSGVOFeldKonfigurationen, param => _canExecute);

            _settingApplyButtonCommand = new RelayCommand(SettingApply, param => _canExecute);
            _settingRestoreButtonCommand = new RelayCommand(SettingRestore, param => _canExecute);
            _exitButtonCommand = new RelayCommand(Exit, param => _canExecute);
            _selectedItemDoubleClickCommand = new RelayCommand(SelectedItemDoubleClick, param => _canExecute);
            _markSelectedItemsButtonCommand = new RelayCommand(MarkSelectedItems, param => _canExecute);

            // Function Parameters assignment to local variables
            orgApplication = pApplication;
            orgDatabase = pApplication.Database;
            _orgDatabaseFolderPath = System.IO.Path.GetDirectoryName(orgDatabase.FileName);
            _orgDatabaseConnectionString = GetSqlConnectionString(orgDatabase.ConnectionString);
            ReadSettings();
            CanExecute = true;
        }
        #endregion

        #region Events
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region ICommands
        public ICommand DeleteAdressenButtonCommand { get => _deleteAdressenButtonCommand; set => _deleteAdressenButtonCommand = value; }
        public ICommand DeleteRechnungenButtonCommand { get => _deleteRechnungenButtonCommand; set => _deleteRechnungenButtonCommand = value; }
        public ICommand DeleteTelefonListeButtonCommand { get => _deleteTelefonListeButtonCommand; set => _deleteTelefonListeButtonCommand = value; }
        public ICommand DeleteVorgaengeButtonCommand { get => _deleteVorgaengeButtonCommand; set => _deleteVorgaengeButtonCommand = value; }
        public ICommand DeleteAktivitaetenButtonCommand { get => _deleteAktivitaetenButtonCommand; set => _deleteAktivitaetenButtonCommand = value; }
        public ICommand DeletePGM22000_MitarbeiterPlanungButtonCommand { get => _deletePGM22000_MitarbeiterPlanungButtonCommand; set => _deletePGM22000_MitarbeiterPlanungButtonCommand = value; }
        public ICommand DeleteRefreshButtonCommand { get => _deleteRefreshButtonCommand; set => _deleteRefreshButtonCommand = value; }
        public ICommand DeleteRunButtonCommand { get => _deleteRunButtonCommand; set => _deleteRunButtonCommand = value; }

        public ICommand ExternalLoadButtonCommand { get => _externalLoadButtonCommand; set => _externalLoadButtonCommand = value; }
        public ICommand ExternalRemoveInSQLButtonCommand { get => _externalRemoveInSQLButtonCommand; set => _externalRemoveInSQLButtonCommand = value; }
        public ICommand ExternalOpenLogFolderButtonCommand { get => _externalOpenLogFolderButtonCommand; set => _externalOpenLogFolderButtonCommand = value; }
        public ICommand ExternalDeleteButtonCommand { get => _externalDeleteButtonCommand; set => _externalDeleteButtonCommand = value; }
        public ICommand ExternalRefreshButtonCommand { get => _externalRefreshButtonCommand; set => _externalRefreshButtonCommand = value; }

        public ICommand CleanAdressenButtonCommand { get => _cleanAdressenButtonCommand; set => _cleanAdressenButtonCommand = value; }
        public ICommand CleanAnsprechpartnerButtonCommand { get => _cleanAnsprechpartnerButtonCommand; set => _cleanAnsprechpartnerButtonCommand = value; }
        public ICommand CleanMitarbeiterButtonCommand { get => _cleanMitarbeiterButtonCommand; set => _cleanMitarbeiterButtonCommand = value; }
        public ICommand CleanRefreshButtonCommand { get => _cleanRefreshButtonCommand; set => _cleanRefreshButtonCommand = value; }
        public ICommand CleanRunButtonCommand { get => _cleanRunButtonCommand; set => _cleanRunButtonCommand = value; }

        public ICommand BlacklistAdressenButtonCommand { get => _blacklistAdressenButtonCommand; set => _blacklistAdressenButtonCommand = value; }
        public ICommand BlacklistAnsprechpartnerButtonCommand { get => _blacklistAnsprechpartnerButtonCommand; set => _blacklistAnsprechpartnerButtonCommand = value; }
        public ICommand BlacklistRefreshButtonCommand { get => _blacklistRefreshButtonCommand; set => _blacklistRefreshButtonCommand = value; }
        public ICommand BlacklistRunButtonCommand { get => _blacklistRunButtonCommand; set => _blacklistRunButtonCommand = value; }

        public ICommand ClassifyNatuerlichePersonButtonCommand { get => _classifyNatuerlichePersonButtonCommand; set => _classifyNatuerlichePersonButtonCommand = value; }
        public ICommand ClassifyJuristischePersonButtonCommand { get => _classifyJuristischePersonButtonCommand; set => _classifyJuristischePersonButtonCommand = value; }
        public ICommand ClassifyAndereButtonCommand { get => _classifyAndereButtonCommand; set => _classifyAndereButtonCommand = value; }
        public ICommand ClassifyRefreshButtonCommand { get => _classifyRefreshButtonCommand; set => _classifyRefreshButtonCommand = value; }
        public ICommand ClassifyRunButtonCommand { get => _classifyRunButtonCommand; set => _classifyRunButtonCommand = value; }

        public ICommand DSGVOFeldKonfigurationenButtonCommand { get => _dSGVOFeldKonfigurationenButtonCommand; set => _dSGVOFeldKonfigurationenButtonCommand = value; }

        public ICommand SettingApplyButtonCommand { get => _settingApplyButtonCommand; set => _settingApplyButtonCommand = value; }
        public ICommand SettingRestoreButtonCommand { get => _settingRestoreButtonCommand; set => _settingRestoreButtonCommand = value; }

        public ICommand ExitButtonCommand { get => _exitButtonCommand; set => _exitButtonCommand = value; }

        public ICommand SelectedItemDoubleClickCommand { get => _selectedItemDoubleClickCommand; set => _selectedItemDoubleClickCommand = value; }

        public ICommand MarkSelectedItemsButtonCommand { get => _markSelectedItemsButtonCommand; set => _markSelectedItemsButtonCommand = value; }
        #endregion

        #region DataGrid Methods
        /// <summary>
        /// Fills the data grid with the result of the command
        /// </summary>
        /// <param name="psCmdString">comand string</param>
        /// <param name="pDrd">datagrid</param>
        /// 
        private void DataGridFill(string psCmdString, DataGrid pDrd)
        {
            // Derives the tab type by dropping the three-letter prefix of the grid name, so
            // grdDelete gives Delete. That type names the DataTable, picks the switch case below
            // and finds chk<Type>SelectAll, so the grids must keep the grd<Type> naming.
            string strType = pDrd.Name.Substring(3, pDrd.Name.Length - 3);

            using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
            {
                try
                {
                    SqlCommand cmd = new SqlCommand(psCmdString, cnn);
                    // Uses the persisted command timeout. The connection string's Connection
                    // Timeout only limits how long opening the connection may take.
                    cmd.CommandTimeout = _persisVarPrivacyCommandTimeout;
                    SqlDataAdapter sda = new SqlDataAdapter(cmd);
                    DataTable dtb = new DataTable("Candidates" + strType);
                    // Fill opens and closes the connection by itself when it is closed, so no
                    // explicit Open is needed here.
                    sda.Fill(dtb);

                    // Publishes the table through the matching Candidate property, which raises
                    // PropertyChanged. The Delete type also shows the mark button, and External
                    // shows the total-count label. A type not listed here stores nothing.
                    switch (strType)
                    {
                        case "Delete":
                            CandidateDelete = dtb;
                            Formular.btnDeleteMark.Visibility = Visibility.Visible;
                            break;
                        case "External":
                            CandidateExternal = dtb;
                            Formular.tebExternalTotalCount.Visibility = Visibility.Visible;
                            break;
                        case "Clean":
                            CandidateClean = dtb;
                            break;
                        case "Blacklist":
                            CandidateBlacklist = dtb;
                            break;
                        case "Classify":
                            CandidateClassify = dtb;
                            break;
                    }

                    // FindName returns null when the window has no such check box, and the null
                    // check keeps that case quiet.
                    CheckBox chkSelectAll = (CheckBox)Formular.FindName("chk" + strType + "SelectAll");
                    if (chkSelectAll != null) chkSelectAll.Visibility = Visibility.Visible;

                    string strSearch = "";
                    // Hides the bookkeeping columns: any header equal to TABLENAME, or ending in
                    // ID in any case, which covers ID, __Org_RecordOID, Adressen_ID and
                    // BlackListID. The first remaining header is kept as the search column. For
                    // the address delete list, Tablename, __Org_RecordOID and ID collapse and
                    // Adresse becomes the search path.
                    foreach (DataGridColumn column in pDrd.Columns)
                    {
                        string strHeader = column.Header.ToString();

                        // Suche im DG feststellen
                        if (strHeader.ToUpper() == "TABLENAME" || 
                            strHeader.Substring(strHeader.Length - 2).ToUpper() == "ID")
                        {
                            column.Visibility = Visibility.Collapsed;
                        }
                        else
                        {
                            if (strSearch == "") strSearch = strHeader;
                        }
                    }

                    // Scrolls the first row into view and forces a layout pass, so a newly loaded
                    // list starts at the top.
                    if (pDrd.Items.Count > 0)
                    {
                        pDrd.ScrollIntoView(pDrd.Items[0]);
                        pDrd.UpdateLayout();
                    }

                    // Enables keyboard type-ahead on the first visible column; when no column
                    // stayed visible, the grid keeps its previous search path.
                    if (strSearch != "") TextSearch.SetTextPath(pDrd, strSearch);
                }
                catch (Exception ex)
                {
                    // Query failures are shown with the tab type in the caption and are not
                    // rethrown, so the caller carries on with whatever the grid now holds.
                    MessageBox.Show(ex.Message, "Exception MainViewModel.DataGridFill: " + strType, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
        }
        #endregion

        #region DeleteRecords Methods
        /// <summary>
        /// Format string whose placeholders {0} to {3} take the activity, invoice, project and AddI
        /// month settings in that order. The database function decides which addresses qualify;
        /// this query only names, combines and orders its columns.
        /// </summary>
        private const string CPRIVACY_DELETE_ADDRESS =
     @"SELECT 'Adressen' AS Tablename, __Org_RecordOID, ID, " +
            @"LTRIM(RTRIM(Name + ' ' + ISNULL(Zusatz, ''))) AS [Adresse], " +
            @"MinRechnungsdatum AS [Erste Rechnung], " +
            @"MaxRechnungsdatum AS [Letzte Rechnung], " +
            @"AnzahlRechnungen AS [Anzahl Rechnungen], " +
            @"MinAktivitaetsdatum AS [Erste Aktivität], " +
            @"MaxAktivitaetsdatum AS [Letzte Aktivität], " +
            @"AnzahlAktivitaeten AS [Anzahl Aktivitäten] " +
     @"FROM privacy.ufnAddressListToDelete({0}, {1}, {2}, {3}) AS ucltcu ORDER BY [Adresse]";
        /// <summary>
        /// Loads the address deletion candidates into the delete grid. The project line of the info
        /// text appears only when the database has a PRJ_ProjektAdressen table. Setting
        /// btnDeleteRun.Tag to Adressen is what lets DeleteRun delete from the host table of that
        /// name, and lets DeleteRefresh call this method again.
        /// </summary>
        public void DeleteAdressen(object obj)
        { 
            // With the defaults 24, 132, 24 and 12, the FROM clause reads
            // privacy.ufnAddressListToDelete(24, 132, 24, 12). The settings are ints, so they are
            // formatted as plain numbers.
            string strCmd = string.Format(CPRIVACY_DELETE_ADDRESS, _persisVarPrivacyDeleteAddressActiMonths, _persisVarPrivacyDeleteAddressInvoMonths, _persisVarPrivacyDeleteAddressPrjIMonths, _persisVarPrivacyDeleteAddressAddIMonths);

            if (orgDatabase.Tables.IsItem("PRJ_ProjektAdressen"))
                DisplayInfo =
                    @"Für die Einhaltung der Datenschutzbestimmungen sollten Adressen mit denen seit einer bestimmten Zeit kein Kontakt besteht, gelöscht werden. Es werden Adressen aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                     @"- keine eingehenden Aktivitäten jünger als " + PersisVarPrivacyDeleteAddressActiMonthsSaved.ToString() + " Monate" + Environment.NewLine +
                     @"- keine Rechnungen jünger als " + PersisVarPrivacyDeleteAddressInvoMonthsSaved.ToString() + " Monate" + Environment.NewLine +
                     @"- keine Beteiligung an Projekten, die nicht mindestens seit " + PersisVarPrivacyDeleteAddressPrjIMonthsSaved.ToString() + " Monaten abgeschlossen sind" + Environment.NewLine +
                     @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                    @"Selektieren Sie die Adressen, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                    ;
            else
                DisplayInfo =
                    @"Für die Einhaltung der Datenschutzbestimmungen sollten Adressen mit denen seit einer bestimmten Zeit kein Kontakt besteht, gelöscht werden. Es werden Adressen aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                     @"- keine eingehenden Aktivitäten jünger als " + PersisVarPrivacyDeleteAddressActiMonthsSaved.ToString() + " Monate" + Environment.NewLine +
                     @"- keine Rechnungen jünger als " + PersisVarPrivacyDeleteAddressInvoMonthsSaved.ToString() + " Monate" + Environment.NewLine +
                     @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                     @"Selektieren Sie die Adressen, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                     ;
            // The page Tag receives the same explanation as DisplayInfo, so each page keeps the
            // text of its own last loaded list.
            Formular.pgeDelete.Tag = DisplayInfo;

            // The wait cursor is cleared on both the success path and the exception path below.
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // The Tag is the contract with the Run and Refresh handlers: DeleteSelectedRecords
                // uses it as the host table name, and DataGridRefresh rebuilds the method name
                // from Delete plus the Tag.
                Formular.btnDeleteRun.Tag = "Adressen";
                DataGridFill(strCmd, Formular.grdDelete);

                // The select-all label starts at zero selected out of the row count, e.g. Alle
                // Auswählen (0/17), and the box is disabled when the list is empty.
                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (0/" + Formular.grdDelete.Items.Count.ToString() + ")";
                Formular.chkDeleteSelectAll.IsChecked = false;
                Formular.chkDeleteSelectAll.IsEnabled = (Formular.grdDelete.Items.Count > 0);

                // Offers the follow-up deletion of external files after record deletions;
                // DeleteTelefonListe hides this box again.
                Formular.chkDeleteExternal.Visibility = Visibility.Visible;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteAdressen", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// The single placeholder {0} takes the invoice month setting; the database function
        /// selects which invoices qualify.
        /// </summary>
        private const string CPRIVACY_DELETE_INVOICE =
            @"SELECT 'Rechnungen' AS Tablename, __Org_RecordOID, ID, " +
                    @"LTRIM(RTRIM(Name + ' ' + ISNULL(Zusatz, ''))) AS [Rechnung], " +
                    @"Datum, " +
                    @"Rechnungsnummer " +
             @"FROM privacy.ufnInvoiceListToDelete({0}) ORDER BY [Rechnung]";
        /// <summary>
        /// Same flow as DeleteAdressen, but for invoices. The age limit reuses the address
        /// invoice-month setting, so changing that setting moves both lists.
        /// </summary>
        public void DeleteRechnungen(object obj)
        {
            string strCmd = string.Format(CPRIVACY_DELETE_INVOICE, _persisVarPrivacyDeleteAddressInvoMonths);

            DisplayInfo =
                @"Für die Einhaltung der Datenschutzbestimmungen sollten ältere Rechnungen gelöscht werden. Es werden Rechnungen aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                 @"- älter als " + PersisVarPrivacyDeleteAddressInvoMonthsSaved.ToString() + " Monate" + Environment.NewLine +
                 @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                 @"Selektieren Sie die Rechnungen, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                 ;
            Formular.pgeDelete.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // The Tag Rechnungen must match a host table name, because DeleteSelectedRecords
                // looks the table up by it.
                Formular.btnDeleteRun.Tag = "Rechnungen";
                DataGridFill(strCmd, Formular.grdDelete);

                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (0/" + Formular.grdDelete.Items.Count.ToString() + ")";
                Formular.chkDeleteSelectAll.IsChecked = false;
                Formular.chkDeleteSelectAll.IsEnabled = (Formular.grdDelete.Items.Count > 0);

                Formular.chkDeleteExternal.Visibility = Visibility.Visible;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteRechnungen", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Lists processes whose end date and latest activity date, if any, are both at least N
        /// months in the past. The latest activity date is the later of the maximum Datum and the maximum
        /// DatumBis.
        /// </summary>
        public void DeleteVorgaenge(object obj)
        {
            // The months are concatenated into the SQL as an integer. With 60, a process that
            // ended 61 months ago and whose activities last ended 70 months ago is listed, while
            // one with an activity dated 10 months ago is not. A process with a NULL EndDatum
            // never matches, because the comparison yields unknown.
            string strCmd = @"SELECT 'Vorgaenge' AS Tablename, v.__Org_RecordOID, v.ID, v.Betreff, v.EndDatum AS [Enddatum], v.Abgeschlossen " +
                           @"FROM Vorgaenge v " +
                           @"LEFT JOIN (SELECT(CASE " +
                                                @"WHEN MAX(a.DatumBis) IS NULL OR MAX(a.Datum) > MAX(a.DatumBis) THEN MAX(a.Datum) " +
                                                @"ELSE MAX(a.DatumBis) " +
                                           @"END) AS DatumMax, a.VorgangID " +
                                      @"FROM Aktivitaeten a " +
                                      @"GROUP BY a.VorgangID " +
                                     @") a ON a.VorgangID = v.ID " +
                            @"WHERE (v.EndDatum<=DATEADD(MONTH, -" + _persisVarPrivacyDeleteProcessMonths.ToString() + ", GETDATE())) AND " +
                                  @"(a.DatumMax IS NULL OR a.DatumMax<=DATEADD(MONTH, -" + _persisVarPrivacyDeleteProcessMonths.ToString() + ", GETDATE())) " +
                            @"ORDER BY Betreff";
            // Unlike the address and invoice texts, this text quotes the current setting and not a
            // Saved copy.
            DisplayInfo =
                @"Für die Einhaltung der Datenschutzbestimmungen sollten ältere Vorgänge gelöscht werden. Es werden Vorgänge aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                 @"- älter als " + _persisVarPrivacyDeleteProcessMonths.ToString() + " Monate" + Environment.NewLine +
                 @"- letzte Aktivität älter als " + _persisVarPrivacyDeleteProcessMonths.ToString() + " Monate" + Environment.NewLine +
                 @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                @"Selektieren Sie die Vorgänge, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                ;
            Formular.pgeDelete.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // Vorgaenge is both the host table looked up on delete and the suffix
                // DataGridRefresh appends to Delete.
                Formular.btnDeleteRun.Tag = "Vorgaenge";
                DataGridFill(strCmd, Formular.grdDelete);

                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (0/" + Formular.grdDelete.Items.Count.ToString() + ")";
                Formular.chkDeleteSelectAll.IsChecked = false;
                Formular.chkDeleteSelectAll.IsEnabled = (Formular.grdDelete.Items.Count > 0);

                Formular.chkDeleteExternal.Visibility = Visibility.Visible;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteVorgaenge", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        public void DeleteAktivitaeten(object obj)
        {
            // Lists activities whose Datum lies at least N months back, N being the activity month
            // setting. Rows with a NULL Datum never match.
            string strCmd =
                @"SELECT 'Aktivitaeten' AS Tablename, __Org_RecordOID, ID, Betreff, Datum, Erledigt FROM Aktivitaeten " +
                "WHERE Datum <=DATEADD(MONTH, -" + _persisVarPrivacyDeleteActivityMonths.ToString() + ", GETDATE())" +
                " ORDER BY Betreff";
            DisplayInfo =
                @"Für die Einhaltung der Datenschutzbestimmungen sollten ältere Aktivitäten gelöscht werden. Es werden Aktivitäten aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                 @"- älter als " + _persisVarPrivacyDeleteActivityMonths.ToString() + " Monate" + Environment.NewLine +
                 @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                @"Selektieren Sie die Aktivitäten, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                ;
            Formular.pgeDelete.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Formular.btnDeleteRun.Tag = "Aktivitaeten";
                DataGridFill(strCmd, Formular.grdDelete);

                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (0/" + Formular.grdDelete.Items.Count.ToString() + ")";
                Formular.chkDeleteSelectAll.IsChecked = false;
                Formular.chkDeleteSelectAll.IsEnabled = (Formular.grdDelete.Items.Count > 0);

                Formular.chkDeleteExternal.Visibility = Visibility.Visible;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteAktivitaeten", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        public void DeletePGM22000_MitarbeiterPlanung(object obj)
        {
            // Joins the employee table only to show the person's name. The INNER JOIN drops
            // planning rows whose MitarbeiterID has no employee, and the age test uses DatumBis,
            // the end of the planned period.
            string strCmd =
                @"SELECT 'PGM22000_MitarbeiterPlanung' AS Tablename, mp.__Org_RecordOID, mp.ID, LTRIM(RTRIM(m.Vorname + ' ' + m.Name)) AS Name, mp.Betreff, mp.DatumVon AS [Datum von], mp.DatumBis AS [Datum bis] "+
                @"FROM PGM22000_MitarbeiterPlanung mp "+
                @"INNER JOIN PGM22000_PzeMitarbeiter m ON m.ID = mp.MitarbeiterID "+ 
                @"WHERE DatumBis <=DATEADD(MONTH, -" + _persisVarPrivacyDeletePersonalplanungMonths.ToString() + ", GETDATE()) "+
                @"ORDER BY mp.Benutzername, mp.Betreff, mp.DatumVon";
            DisplayInfo =
                @"Für die Einhaltung der Datenschutzbestimmungen sollten ältere Eintragungen in die Mitarbeiterplanung gelöscht werden. Es werden Eintragungen aufgelistet, die die folgenden Eigenschaften aufweisen:" + Environment.NewLine +
                 @"- älter als " + _persisVarPrivacyDeletePersonalplanungMonths.ToString() + " Monate" + Environment.NewLine +
                 @"Die Werte können Sie in den Einstellungen bearbeiten." + Environment.NewLine +
                @"Selektieren Sie die Eintragungen, die gelöscht werden sollen und betätigen Sie dann die Schaltfläche ""Löschen""."
                ;
            Formular.pgeDelete.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // This Tag doubles as a host table name and as the method suffix, giving
                // DeletePGM22000_MitarbeiterPlanung on refresh.
                Formular.btnDeleteRun.Tag = "PGM22000_MitarbeiterPlanung";
                DataGridFill(strCmd, Formular.grdDelete);

                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (0/" + Formular.grdDelete.Items.Count.ToString() + ")";
                Formular.chkDeleteSelectAll.IsChecked = false;
                Formular.chkDeleteSelectAll.IsEnabled = (Formular.grdDelete.Items.Count > 0);

                Formular.chkDeleteExternal.Visibility = Visibility.Visible;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeletePGM22000_MitarbeiterPlanung", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Loads a one-row summary instead of records. The query counts call-log entries whose
        /// BeginTime is on or before today minus the configured days. It supplies dummy '0' values
        /// for OID and ID, so the row keeps the shared column layout.
        /// </summary>
        public void DeleteTelefonListe(object obj)
        {
            string strCmd =
                @"SELECT 'PELDEVEX_CallLog' AS Tablename, '0' AS __Org_RecordOID, '0' AS ID, 'Anzahl: ' + CONVERT(varchar(10), Count(*)) AS PELDEVEX_CallLog " +
                @"FROM PELDEVEX_CallLog AS PELDEVEX_CallLog " +
                @"WHERE BeginTime <= '";
            DateTime dtBeginTime = DateTime.Today;
            // With the setting "30", the cutoff is today minus 30 days. It is written as yyyyMMdd,
            // an unseparated date form that SQL Server reads regardless of language settings.
            dtBeginTime = dtBeginTime.AddDays(-Convert.ToInt32(_persisVarPELDEVEX_CleanCallLogAfterDays));

            strCmd += dtBeginTime.ToString("yyyyMMdd") + "'";
            DisplayInfo =
                @"Für die Einhaltung der Datenschutzbestimmungen sollten Informationen zu länger in der Vergangenheit liegenden Telefonaten gelöscht werden. Es werden aus den Gesprächlisten aller Benutzer von braraVio Phone alle Einträge, die älter als " + PersisVarPELDEVEX_CleanCallLogAfterDaysSaved.ToString() + " Tage sind, entfernt." + Environment.NewLine +
                @"Den Wert können Sie in den Einstellungen bearbeiten. Dort können Sie des Weiteren bestimmen, ob die Löschung bei jedem Start von braraVio automatisch durchgeführt werden soll." + Environment.NewLine +
                @"Betätigen Sie die Schaltfläche ""Löschen"", um die Einträge zu löschen."
                ;
            Formular.pgeDelete.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // TelefonListe is no host table; DeleteRun checks for this exact Tag and takes its
                // own path instead of DeleteSelectedRecords.
                Formular.btnDeleteRun.Tag = "TelefonListe";
                DataGridFill(strCmd, Formular.grdDelete);

                // Reads the fourth column of the only row, text such as Anzahl: 42, and keeps the
                // first run of digits. That 42 becomes the count DeleteRun uses as its progress
                // total.
                string strAnzahl = (Formular.grdDelete.Items[0] as DataRowView).Row.ItemArray[3].ToString();
                strAnzahl = Regex.Match(strAnzahl, @"\d+").Value;
                _countTelephoneMessages = Convert.ToInt32(strAnzahl);

                // The selection is forced: the single summary row counts as all selected and the
                // select-all box is locked. The mark button that DataGridFill just made visible is
                // hidden again, because the row stands for no real record; this must come after
                // DataGridFill.
                Formular.chkDeleteSelectAll.Content = "Alle Auswählen (1/1)";
                Formular.chkDeleteSelectAll.IsChecked = true;
                Formular.chkDeleteSelectAll.IsEnabled = false;
                Formular.btnDeleteMark.Visibility = Visibility.Hidden;

                // No external files follow from call-log rows, and the row is selected only when
                // there is something to delete.
                Formular.chkDeleteExternal.Visibility = Visibility.Hidden;
                if (_countTelephoneMessages > 0) Formular.grdDelete.SelectedIndex = 0;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteTelefonListe", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Reloads whichever delete list was shown last, through DataGridRefresh and the Tag of the
        /// Run button.
        /// </summary>
        private void DeleteRefresh(object obj)
        {
            DataGridRefresh(obj, "Delete");
        }
        /// <summary>
        /// Deletes what the delete grid offers after a Yes/No confirmation. Call-log rows are
        /// removed by one date-bounded DELETE that ignores the grid selection, and the summary is
        /// then reloaded. Any other list goes through DeleteSelectedRecords, a list reload and a
        /// host refresh. If the external-files box is visible and checked, the external list is
        /// loaded and its files are deleted without a second prompt.
        /// </summary>
        private void DeleteRun(object obj)
        {
            // The Tag names the mode set by the last list loader, e.g. Adressen or TelefonListe.
            string strDataGrid = Formular.btnDeleteRun.Tag.ToString();
            string strMessage = "";
            int iAffectedRecords = 0;

            try
            {
                var DialogResult = MessageBox.Show("Wollen Sie diese Datensätze wirklich löschen?", "Löschlisten", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (DialogResult == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    try
                    {
                        if (strDataGrid == "TelefonListe")
                        {
                            CountToBeDone = 0;
                            // The progress total is the count found when the list was loaded, not
                            // a fresh count.
                            CountToDo = _countTelephoneMessages;

                            Formular.pbrStatus.Visibility = Visibility.Visible;
                            Formular.pbrStatus.Value = 0;
                            // Invoking at Background priority lets pending render work run first,
                            // so the reset bar is drawn before the blocking database call.
                            Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);

                            string strCmd = @"DELETE FROM PELDEVEX_CallLog WHERE BeginTime <= '";
                            DateTime dtBeginTime = DateTime.Today;
                            // Recomputes the same cutoff as DeleteTelefonListe, so the deleted
                            // range matches the counted one as long as the day has not changed in
                            // between.
                            dtBeginTime = dtBeginTime.AddDays(-Convert.ToInt32(_persisVarPELDEVEX_CleanCallLogAfterDays));

                            strCmd += dtBeginTime.ToString("yyyyMMdd") + "'";
                            using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                            {
                                cnn.Open();
                                using (SqlTransaction trn = cnn.BeginTransaction())
                                {
                                    try
                                    {
                                        using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                                        {
                                            // ExecuteNonQuery returns the number of deleted rows,
                                            // which is used for the message and as the final
                                            // progress count.
                                            iAffectedRecords = cmd.ExecuteNonQuery();
                                            trn.Commit();
                                        }
                                        // Reloads the summary, which also sets
                                        // _countTelephoneMessages to the remaining count.
                                        DeleteTelefonListe(obj);
                                        strMessage = @"Es wurde " + iAffectedRecords.ToString() + " Telefoneinträge gelöscht!";
                                    }
                                    catch (Exception ex)
                                    {
                                        // On a SQL error the whole DELETE is undone and the method
                                        // returns at once, so the chained external deletion and
                                        // the result message are skipped.
                                        trn.Rollback();
                                        MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.DeleteRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                        return;
                                    }
                                }

                                cnn.Close();
                                Mouse.OverrideCursor = null;
                            }
                        }
                        else
                        {
                            // Returns the summary text, or an empty string when the mode is not
                            // supported or a batch failed.
                            strMessage = DeleteSelectedRecords(strDataGrid);
                            DeleteRefresh(obj);
                            orgApplication.Refresh();
                        }

                        // Chains into the external-file deletion. Switching to tab index 1 before
                        // ExternalLoad shows that list, which then holds every link in the
                        // external-file table, not only the links from this run.
                        if (Formular.chkDeleteExternal.IsVisible && (bool)Formular.chkDeleteExternal.IsChecked)
                        { 
                            Formular.tabControl.SelectedIndex = 1;
                            ExternalLoad(obj);
                            DeleteExternalFilesInForm(obj);
                        }

                        Mouse.OverrideCursor = null;
                        if (strDataGrid == "TelefonListe")
                        {
                            // For call-log deletions the counters end at the number actually
                            // deleted, which can differ from the count shown at load time.
                            CountToBeDone = iAffectedRecords;
                            CountToDo = iAffectedRecords;

                            Formular.pbrStatus.Value = Formular.pbrStatus.Maximum;
                            Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = Formular.pbrStatus.Maximum, DispatcherPriority.Background);
                        }

                        MessageBox.Show(strMessage, "Löschlisten", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                    catch (SystemException ex)
                    {
                        Mouse.OverrideCursor = null;
                        MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    }
                }
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
            // Runs after both the confirmed and the declined path, so the bar never stays visible
            // after a normal return.
            Formular.pbrStatus.Visibility = Visibility.Hidden;
            return;
        }
        /// <summary>
        /// Deletes the selected top-level records with their dependent records through
        /// privacy.spDeleteRecordsInTable, sending the IDs in batches. The batch size is 2 for
        /// Adressen and the PrivacyDeleteAddressInSubset setting (default 5) for the other
        /// supported tables; any other mode returns an empty string without deleting. A failed
        /// batch stops the run with an empty string, while earlier batches stay committed.
        /// </summary>
        private string DeleteSelectedRecords(string a_strObjectname)
        {
            braraVio.Interop.DbServer.Table Tabelle;
            string lstrJoinString = "";
            string lstrTables = "";
            string lstrIDs = "";
            int lngDeleteInSubset = 0;
            int lngTotalRecordsDeleted = 0;
            int iCountSubsets = 0;
            int lngRecordsDeleted = 0;
            int ll = 0;
            int i1 = 0;
            bool blnReturn = false;

            try
            {
                Mouse.OverrideCursor = Cursors.Wait;
                switch (a_strObjectname)
                {
                    case "Adressen":
                        lngDeleteInSubset = 2;
                        break;
                    case "Rechnungen":
                    case "Vorgaenge":
                    case "Aktivitaeten":
                    case "PGM22000_MitarbeiterPlanung":
                        // ReadPersistVarSetting creates this variable with the value 5 when it
                        // does not exist yet.
                        lngDeleteInSubset = Convert.ToInt32(ReadPersistVarSetting("PrivacyDeleteAddressInSubset", 5));
                        break;
                    default:
                        return "";
                }
                CountToBeDone = 0;
                CountToDo = Formular.grdDelete.SelectedItems.Count;
                Formular.pbrStatus.Visibility = Visibility.Visible;
                Formular.pbrStatus.Value = 0;
                Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);

                // The host table is looked up by the Tag, so every Tag a delete loader uses must
                // equal a host table name.
                Tabelle = orgDatabase.Tables[Formular.btnDeleteRun.Tag.ToString()];
                ll = Formular.grdDelete.SelectedItems.Count;
                // For a top table T with detail table D, the join text gets the line LEFT JOIN D
                // AS D_1 ON ... and the alias list becomes D_1. The top table itself is addressed
                // as T_1, the alias passed with each batch below.
                GetSQLTableRelationForbraraVioTable(Tabelle, ref lstrJoinString, ref lstrTables);

                Progress<int> progress = new Progress<int>(value => Formular.pbrStatus.Value = value);
                foreach (DataRowView dv in Formular.grdDelete.SelectedItems)
                {
                    // Column 2 holds the record ID. The IDs are joined by commas, e.g. 17,18, and
                    // the trailing comma is trimmed before sending.
                    lstrIDs += dv[2].ToString() + ",";
                    i1++;
                    // With 12 selected rows and a batch size of 5, batches of 5 and 5 are sent
                    // inside the loop, and the bar shows 5*100/12 = 41, then 10*100/12 = 83. The
                    // remaining 2 IDs are sent after the loop.
                    if (i1 == lngDeleteInSubset)
                    {
                        iCountSubsets++;
                        if (lstrIDs.Substring(lstrIDs.Length - 1) == ",") lstrIDs = lstrIDs.Substring(0, lstrIDs.Length - 1);
                        // Each call uses its own connection and transaction, so the procedure
                        // commits batch by batch and a later failure cannot undo an earlier batch.
                        blnReturn = AddDeleteRecordsInTable(Tabelle.Name, Tabelle.Name + "_1", lstrTables, lstrJoinString, @"ID", lstrIDs, ref lngRecordsDeleted);
                        if (!blnReturn) return "";
                        lngTotalRecordsDeleted = lngTotalRecordsDeleted + lngRecordsDeleted;
                        CountToBeDone = iCountSubsets * lngDeleteInSubset;
                        Formular.pbrStatus.Value = iCountSubsets * lngDeleteInSubset * 100 / CountToDo;
                        Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = iCountSubsets * lngDeleteInSubset * 100 / CountToDo, DispatcherPriority.Background);
                        i1 = 0;
                        lstrIDs = "";
                    }
                }

                // Sends the remainder that did not fill a whole batch; with an exact multiple the
                // string is empty and this block is skipped.
                if (lstrIDs.Length > 0)
                {
                    if (lstrIDs.Substring(lstrIDs.Length - 1) == ",") lstrIDs = lstrIDs.Substring(0, lstrIDs.Length - 1);
                    blnReturn = AddDeleteRecordsInTable(Tabelle.Name, Tabelle.Name + "_1", lstrTables, lstrJoinString, @"ID", lstrIDs, ref lngRecordsDeleted);
                    if (!blnReturn) return "";
                    lngTotalRecordsDeleted = lngTotalRecordsDeleted + lngRecordsDeleted;
                }

                CountToBeDone = CountToDo;
                Formular.pbrStatus.Value = Formular.pbrStatus.Maximum;
                Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = Formular.pbrStatus.Maximum, DispatcherPriority.Background);
                Mouse.OverrideCursor = null;

                // The message treats the procedure's reported total as including the top records
                // and subtracts the ll selected rows. For example, a total of 11 for 3 addresses
                // is shown as 8 dependent records.
                return "Es wurden " + ll.ToString() + " " + Tabelle.Name + " mit insgesamt " + (lngTotalRecordsDeleted - ll).ToString() + " untergeordneten Datensätze gelöscht!";
            }
            catch (SystemException ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteSelectedRecords", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                // The exception text is returned as the result, so DeleteRun shows it a second
                // time in its result box.
                return ex.Message;
            }
        }
        #endregion

        #region ExternalDelete Methods
        /// <summary>
        /// Loads every distinct document link from the external-file table with an empty Ergebnis
        /// column, which DeleteExternalFilesInForm fills in later. The label then shows the row
        /// count.
        /// </summary>
        private void ExternalLoad(object obj)
        {
            string strCmd =
                @"SELECT DISTINCT [DocLink], '' AS Ergebnis FROM [privacy].[__Org_Documents_ExternalFileNamesFromDeletedRecords]";
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                DataGridFill(strCmd, Formular.grdExternal);
                Formular.tebExternalTotalCount.Text = "Anzahl: " + Formular.grdExternal.Items.Count.ToString();

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.ExternalLoad", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        private void ExternalRemoveInSQL(object obj)
        {
            // Has no WHERE clause: the whole table is emptied, and no file on disk is touched.
            string strCmd = @"DELETE FROM [privacy].[__Org_Documents_ExternalFileNamesFromDeletedRecords]";
            MessageBoxResult DialogResult = MessageBox.Show("Wollen Sie die Liste wirklich leeren?", "Liste leeren", MessageBoxButton.YesNo, MessageBoxImage.Question);
            if (DialogResult == MessageBoxResult.Yes)
            {
                try
                {
                    using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                    {
                        cnn.Open();
                        using (SqlTransaction trn = cnn.BeginTransaction())
                        {
                            try
                            {
                                using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                                {
                                    cmd.ExecuteNonQuery();
                                    trn.Commit();
                                    // The list is reloaded only after a successful commit, so the
                                    // grid then shows the empty table.
                                    ExternalLoad(obj);
                                    MessageBox.Show("Dateilöschliste wurde geleert.", "Liste leeren", MessageBoxButton.OK, MessageBoxImage.Information);
                                }
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.ExternalRemoveInSQL", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                return;
                            }
                        }

                        cnn.Close();
                    }
                }
                catch (SystemException ex)
                {
                    MessageBox.Show(ex.Message, "Exception MainViewModel.ExternalRemoveInSQL", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
        }
        /// <summary>
        /// Creates the log folder when it is missing, so Explorer always has an existing folder to
        /// open.
        /// </summary>
        private void ExternalOpenLogFolder(object obj)
        {
            try
            {
                var logFilePath = _orgDatabaseFolderPath + _deleteExternalFileLogDir;
                if (!Directory.Exists(logFilePath)) Directory.CreateDirectory(logFilePath);
                Process.Start("explorer.exe", logFilePath);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ExternalOpenLogFolder", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

        }
        /// <summary>
        /// Confirmation wrapper for the button. DeleteRun calls DeleteExternalFilesInForm directly
        /// and skips this prompt.
        /// </summary>
        public void ExternalDelete(object obj)
        {
            MessageBoxResult DialogResult = MessageBox.Show("Wollen Sie alle externe Dateien wirklich löschen?", "Löschlisten", MessageBoxButton.YesNo, MessageBoxImage.Question);
            if (DialogResult == MessageBoxResult.Yes)
            {
                DeleteExternalFilesInForm(obj);
            }
        }
        /// <summary>
        /// Deletes every file listed in the external grid, not only the selected rows, and writes
        /// two logs per run in the log folder, one for successes and one for failures. Each deleted
        /// file also has its link row removed from the table; missing or locked files keep theirs.
        /// After the list is reloaded, the recorded result of each remaining path is written into
        /// its Ergebnis cell, so the grid shows why those files are still listed.
        /// </summary>
        private void DeleteExternalFilesInForm(object obj)
        {
            IDictionary<string, string> filePathResultDict = new Dictionary<string, string>();

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                string successfulStreamPath, failedStreamPath;
                // The second-resolution timestamp ties the success log and the failure log of one
                // run together.
                string currentTimeStamp = DateTime.Now.ToString("yyyyMMddHHmmss");

                successfulStreamPath = _orgDatabaseFolderPath + "\\Logs\\DeleteExternalFiles\\DeleteExternalFiles_" + currentTimeStamp + "_Successful.log";
                failedStreamPath = _orgDatabaseFolderPath + "\\Logs\\DeleteExternalFiles\\DeleteExternalFiles_" + currentTimeStamp + "_Failed.log";

                bool logDirectoryExists = Directory.Exists(_orgDatabaseFolderPath + _deleteExternalFileLogDir);
                if (!logDirectoryExists)
                    Directory.CreateDirectory(_orgDatabaseFolderPath + _deleteExternalFileLogDir);

                // Both writers open before the loop and are closed after it, so each log collects
                // one line per file of this run.
                StreamWriter streamWriterSuccessfulDeletes = new StreamWriter(successfulStreamPath);
                StreamWriter streamWriterFailedDeletes = new StreamWriter(failedStreamPath);

                CountToBeDone = 0;
                // The total is the full row count, which matches a loop over Items rather than
                // over SelectedItems.
                CountToDo = Formular.grdExternal.Items.Count;
                Formular.pbrStatus.Visibility = Visibility.Visible;
                Formular.pbrStatus.Value = 0;
                Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);

                foreach (DataRowView dv in Formular.grdExternal.Items)
                {
                    var filePath = dv[0].ToString();
                    string tempResult;
                    // Only IO and access errors become a result text; any other exception leaves
                    // the loop and is reported by the outer catch.
                    if (File.Exists(filePath))
                    {
                        try
                        {
                            File.Delete(filePath);
                            // RemoveRecordsDocLink handles its own errors and reports nothing
                            // back, so the result is OK as soon as the file itself is gone.
                            RemoveRecordsDocLink(filePath);
                            tempResult = "OK";
                        }
                        catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
                        {
                            // Removes the path, quotes and double spaces from the system message;
                            // the log line already starts with the path.
                            tempResult = ex.Message.ToString().Replace(filePath, "").Replace("\"", "").Replace("  ", " ");
                        }
                    }
                    else
                    {
                        tempResult = "Datei nicht vorhanden";
                    }

                    // Keeps the first result for each path. The list comes from a DISTINCT query,
                    // so this guard only matters if a path shows up twice.
                    if (!filePathResultDict.ContainsKey(filePath))
                        filePathResultDict.Add(filePath, tempResult);

                    if (tempResult == "OK")
                        streamWriterSuccessfulDeletes.WriteLine(filePath + "   *   " + tempResult);
                    else
                        streamWriterFailedDeletes.WriteLine(filePath + "   *   " + tempResult);

                    CountToBeDone++;
                    // Integer percentage: the 3rd of 8 files gives 3*100/8 = 37. CountToDo is at
                    // least 1 whenever the loop body runs.
                    Formular.pbrStatus.Value = CountToBeDone * 100 / CountToDo;
                    Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = CountToBeDone * 100 / CountToDo, DispatcherPriority.Background);
                }

                streamWriterSuccessfulDeletes.Close();
                streamWriterFailedDeletes.Close();

                // The reload drops the rows whose link was removed, so the loop below only labels
                // files that failed or were missing.
                ExternalLoad(obj);
                foreach (DataRowView dv in Formular.grdExternal.Items)
                {
                    var filePath = dv[0].ToString();
                    if (filePathResultDict.ContainsKey(filePath))
                    {
                        // Writes into the freshly loaded DataTable row; nothing of this result is
                        // stored in the database.
                        dv[1] = filePathResultDict[filePath];
                    }
                }

                Mouse.OverrideCursor = null;
                Formular.pbrStatus.Visibility = Visibility.Hidden;
            }
            catch (SystemException ex)
            {
                Mouse.OverrideCursor = null;
                Formular.pbrStatus.Visibility = Visibility.Hidden;
                MessageBox.Show(ex.Message, "Exception MainViewModel.DeleteExternalFilesInForm", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Removes the link rows matching one exact path. The path goes in as a parameter, and the
        /// statement runs in its own connection and transaction. Errors are shown, not rethrown.
        /// </summary>
        private void RemoveRecordsDocLink(string psFilePath)
        {
            string strCmd = "DELETE FROM [privacy].[__Org_Documents_ExternalFileNamesFromDeletedRecords]" +
                           " WHERE DocLink=@DocLink";

            try
            {
                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                {
                    cnn.Open();
                    using (SqlTransaction trn = cnn.BeginTransaction())
                    {
                        try
                        {
                            using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                            {
                                // A parameter rather than concatenation, so quotes or other
                                // characters in the path are matched as they are.
                                cmd.Parameters.AddWithValue("@DocLink", psFilePath);
                                cmd.ExecuteNonQuery();
                                trn.Commit();
                            }
                        }
                        catch (Exception ex)
                        {
                            trn.Rollback();
                            MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.RemoveRecordsDocLink", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                            return;
                        }
                    }

                    cnn.Close();
                }
            }
            catch (SystemException ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.RemoveRecordsDocLink", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        private DataGridCell GetCell(DataGrid pdg, int pirowIndex, int picolumnIndex)
        {
            DataGridRow rowContainer = pdg.ItemContainerGenerator.ContainerFromIndex(pirowIndex) as DataGridRow;
            FrameworkElement cell = pdg.Columns[picolumnIndex].GetCellContent(rowContainer);

            return cell.Parent as DataGridCell;
        }
        private void ExternalRefresh(object obj)
        {
            ExternalLoad(obj);
        }
        #endregion

        #region CleanUp Methods
        /// <summary>
        /// The candidate rules live in the database function; this query only adds the table name
        /// and a display name built from Name and Zusatz.
        /// </summary>
        private const string CPRIVACY_CLEARUP_ADDRESS =
                       @"SELECT 'Adressen' AS Tablename, __Org_RecordOID, ID,  " +
                              @"LTRIM(RTRIM(Name + ' ' + ISNULL(Zusatz, ''))) AS [Adresse] " +
                       @"FROM privacy.ufnAddressListToCleanUp() AS ucltcu ORDER BY [Adresse]";
        /// <summary>
        /// Loads the addresses whose contacts can be cleaned. CleanRun later queues each selected
        /// address with the flag that covers all of its contacts. The project line of the info text
        /// is added only when PRJ_ProjektAdressen exists.
        /// </summary>
        public void CleanAdressen(object obj)
        {
            string strCmd = CPRIVACY_CLEARUP_ADDRESS;

            DisplayInfo =
                @"Für die Einhaltung von Datenschutzbestimmungen sollten Ansprechparterdaten von erloschenen Firmen bereinigt werden. Selektieren Sie die Adressen, deren Ansprechpartnerdaten bereinigt werden sollen und betätigen Sie dann die Schaltfläche ""Bereinigen"". Bei der Bereinigung werden die folgenden Aktionen durchgeführt:" + Environment.NewLine +
                @"- Kennzeichnung aller Ansprechpartner als ""Ausgeschieden""" + Environment.NewLine +
                @"- Löschen der Inhalte aller Ansprechpartnerfelder bis auf die, die in der Tabelle ""DGSVO Feldkonfigurationen"" konfiguriert sind" + Environment.NewLine +
                @"- Löschen aller Ansprechpartnermerkmale";

            if (orgDatabase.Tables.IsItem("PRJ_ProjektAdressen"))
                DisplayInfo += Environment.NewLine + @"- Löschen der Kommunikationsdaten der Ansprechpartner in den Projektbeteiligten im braraVio Projekt-Manager (auch in abgeschlossenen Projekten)";

            Formular.pgeClean.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Formular.btnCleanRun.Tag = "Adressen";
                DataGridFill(strCmd, Formular.grdClean);

                Formular.chkCleanSelectAll.Content = "Alle Auswählen (0/" + Formular.grdClean.Items.Count.ToString() + ")";
                Formular.chkCleanSelectAll.IsChecked = false;
                // Unlike the delete tab, select-all stays enabled here even for an empty list.
                Formular.chkCleanSelectAll.IsEnabled = true;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.CleanAdressen", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Adressen_ID sits at column 3 and ends in ID, so DataGridFill hides it; CleanRun reads
        /// only columns 1 and 2.
        /// </summary>
        private const string CPRIVACY_CLEARUP_CONTACT =
            @"SELECT 'Ansprechpartner' AS Tablename, __Org_RecordOID, ID, Adressen_ID, " +
                   @"LTRIM(RTRIM(ISNULL(Vorname, '') + ' ' + Name)) AS [Ansprechpartner], " +
                   @"LTRIM(RTRIM(Adressen_Name + ' ' + ISNULL(Adressen_Zusatz, ''))) AS [Adresse] " +
            @"FROM privacy.ufnContactListToCleanUp() AS ucltcu ORDER BY [Ansprechpartner], [Adresse]";
        /// <summary>
        /// Loads contacts whose personal data can be cleaned, showing the related address for
        /// orientation. The Tag Ansprechpartner is later passed on as the table name for each
        /// queued contact.
        /// </summary>
        public void CleanAnsprechpartner(object obj)
        {
            string strCmd = CPRIVACY_CLEARUP_CONTACT;

            DisplayInfo =
                @"Für die Einhaltung von Datenschutzbestimmungen sollten personenbezogene Daten von ausgeschiedenen Ansprechpartnern bereinigt werden." + Environment.NewLine +
                @"Selektieren Sie die Ansprechpartner, die bereinigt werden sollen und betätigen Sie dann die Schaltfläche ""Bereinigen"". " + Environment.NewLine +
                @"Es werden die folgenden Daten der ausgeschiedenen Ansprechpartner entfernt:" + Environment.NewLine +
                @"- Inhalte aller Felder bis auf die, die in der Tabelle ""DGSVO Feldkonfigurationen"" konfiguriert sind" + Environment.NewLine +
                @"- alle Ansprechpartnermerkmale";

            if (orgDatabase.Tables.IsItem("PRJ_ProjektAdressen"))
                DisplayInfo += Environment.NewLine + @"- die Kommunikationsdaten der ausgeschiedenen Ansprechpartner in den Projektbeteiligten im braraVio Projekt-Manager  (auch in abgeschlossenen Projekten).";

            Formular.pgeClean.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {

                Formular.btnCleanRun.Tag = "Ansprechpartner";
                DataGridFill(strCmd, Formular.grdClean);

                Formular.chkCleanSelectAll.Content = "Alle Auswählen (0/" + Formular.grdClean.Items.Count.ToString() + ")";
                Formular.chkCleanSelectAll.IsChecked = false;
                Formular.chkCleanSelectAll.IsEnabled = true;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.CleanAnsprechpartner", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// The rows carry PGM22000_PzeMitarbeiter as their table name for double-click and marking,
        /// while the Run button's Tag is Mitarbeiter, which CleanRun maps to AddEmployeeToJobList.
        /// </summary>
        private const string CPRIVACY_CLEARUP_EMPLOYEE =
            @"SELECT 'PGM22000_PzeMitarbeiter' AS Tablename, __Org_RecordOID, ID, " +
                  @"LTRIM(RTRIM(ISNULL(Vorname, '') + ' ' + Name)) AS [Mitarbeiter] " +
            @"FROM privacy.ufnEmployeeListToCleanUp() AS ucltcu ORDER BY [Mitarbeiter]";
        /// <summary>
        /// Loads employees whose personal data can be cleaned. It is public, like the other
        /// loaders, so DataGridRefresh can find it by its name, Clean plus Mitarbeiter.
        /// </summary>
        public void CleanMitarbeiter(object obj)
        {
            string strCmd = CPRIVACY_CLEARUP_EMPLOYEE;

            DisplayInfo =
                @"Für die Einhaltung von Datenschutzbestimmungen sollten personenbezogene Daten von ausgeschiedenen Mitarbeitern bereinigt werden. Selektieren Sie die Mitarbeiter, die bereinigt werden sollen und betätigen Sie dann die Schaltfläche ""Bereinigen"". " + Environment.NewLine +
                @"Es werden die folgenden Daten der ausgeschiedenen Mitarbeiter entfernt:" + Environment.NewLine +
                @"- Inhalte aller Felder der Tabelle ""Mitarbeiter"" bis auf die, die in der Tabelle ""DGSVO Feldkonfigurationen"" konfiguriert sind";
            Formular.pgeClean.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Formular.btnCleanRun.Tag = "Mitarbeiter";
                DataGridFill(strCmd, Formular.grdClean);

                Formular.chkCleanSelectAll.Content = "Alle Auswählen (0/" + Formular.grdClean.Items.Count.ToString() + ")";
                Formular.chkCleanSelectAll.IsChecked = false;
                Formular.chkCleanSelectAll.IsEnabled = true;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.CleanMitarbeiter", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        private void CleanRefresh(object obj)
        {
            DataGridRefresh(obj, "Clean");
        }
        /// <summary>
        /// Runs the clean-up in three steps after confirmation. It clears the current user's
        /// entries from Privacy.CleanUpJobList_aid, queues each selected row through a stored
        /// procedure, and then has ProcessCleanUpList work through the queue. A queueing failure
        /// stops further queueing, but ProcessCleanUpList still runs for the rows already queued.
        /// Success refreshes the list and the host and reports iCountEdit, the number of rows
        /// handed to the queueing procedures.
        /// </summary>
        private void CleanRun(object obj)
        {
            string psContactID = "";
            string psContactRecordOID = "";
            bool bolIsAddress = false;
            string psAddressID = "";
            string psEmployeeID = "";
            string psEmployeeRecordOID = "";

            int iCountEdit = 0;
            bool blnOperation = false;
            bool blnCommit = false;

            try
            {
                MessageBoxResult DialogResult = MessageBox.Show("Wollen Sie diese Datensätze wirklich bereinigen?", "Globales Bereinigen", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (DialogResult == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    // LIKE with the user name plus % also removes rows of any user whose name
                    // starts with the current name, e.g. the user ab also clears the entries of
                    // abc.
                    string strCmd = @"DELETE FROM Privacy.CleanUpJobList_aid WHERE braraVioUser Like @User + '%'";
                    using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                    {
                        cnn.Open();
                        using (SqlTransaction trn = cnn.BeginTransaction())
                        {
                            try
                            {
                                using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                                {
                                    cmd.Parameters.AddWithValue("@User", orgDatabase.Users.CurrentUser.Name);
                                    cmd.ExecuteNonQuery();
                                    trn.Commit();
                                }
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.CleanRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                return;
                            }
                        }

                        cnn.Close();
                    }

                    // From here on the progress bar measures queueing; processing by
                    // ProcessCleanUpList has no intermediate steps.
                    CountToBeDone = 0;
                    CountToDo = Formular.grdClean.SelectedItems.Count;
                    Formular.pbrStatus.Visibility = Visibility.Visible;
                    Formular.pbrStatus.Value = 0;
                    Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);
                    int iCount = 0;

                    foreach (DataRowView dv in Formular.grdClean.SelectedItems)
                    {
                        iCount++;
                        // Column 1 is the record OID and column 2 the ID. Addresses need only the
                        // ID, because their clean-up covers all of their contacts.
                        switch (Formular.btnCleanRun.Tag.ToString())
                        {
                            case "Adressen":
                                psContactID = "";
                                psContactRecordOID = "";
                                bolIsAddress = true;
                                psAddressID = dv[2].ToString();
                                break;
                            case "Ansprechpartner":
                                psContactRecordOID = dv[1].ToString();
                                psContactID = dv[2].ToString();
                                bolIsAddress = false;
                                psAddressID = "";
                                break;
                            case "Mitarbeiter":
                                psEmployeeRecordOID = dv[1].ToString();
                                psEmployeeID = dv[2].ToString();
                                bolIsAddress = false;
                                psAddressID = "";
                                break;
                        }
                        // Mitarbeiter rows go to the employee procedure. All other rows go to the
                        // contact procedure with the Tag as table name and Clean as the action;
                        // for Adressen, bolIsAddress sets the flag that cleans all of the
                        // address's contacts.
                        if (Formular.btnCleanRun.Tag.ToString() == "Mitarbeiter")
                        {
                            iCountEdit++;
                            blnOperation = AddEmployeeToJobList(false, false, false, psEmployeeID, psEmployeeRecordOID);
                            if (!blnOperation)
                            {
                                Mouse.OverrideCursor = null;
                                break;
                            }
                        }
                        else
                        {
                            iCountEdit++;
                            blnOperation = AddContactToJobList(false, false, false, false, psAddressID, psContactID, psContactRecordOID, Formular.btnCleanRun.Tag.ToString(), "Clean", bolIsAddress);
                            if (!blnOperation)
                            {
                                Mouse.OverrideCursor = null;
                                break;
                            }
                        }

                        CountToBeDone = iCount;
                        // Queueing 3 of 4 rows shows 3*100/4 = 75. The bar jumps to Maximum only
                        // after processing has succeeded.
                        Formular.pbrStatus.Value = iCount * 100 / CountToDo;
                        Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = iCount * 100 / CountToDo, DispatcherPriority.Background);
                    }
                    // Also reached after a break in the loop, so whatever was queued before the
                    // failure is still processed.
                    blnCommit = ProcessCleanUpList();
                    if (blnCommit)
                    {
                        CountToBeDone = CountToDo;
                        Formular.pbrStatus.Value = Formular.pbrStatus.Maximum;
                        Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = Formular.pbrStatus.Maximum, DispatcherPriority.Background);

                        CleanRefresh(obj);
                        orgApplication.Refresh();
                        MessageBox.Show(@"Es wurden die personenbezogenen Daten von " + iCountEdit.ToString() + " " + Formular.btnCleanRun.Tag.ToString() + " bereinigt!", "Globales Bereinigen", MessageBoxButton.OK, MessageBoxImage.Information);
                    }

                    Mouse.OverrideCursor = null;
                    Formular.pbrStatus.Visibility = Visibility.Hidden;
                }
                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                Formular.pbrStatus.Visibility = Visibility.Hidden;
                MessageBox.Show(ex.Message, "Exception MainViewModel.CleanRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region Blacklist Methods
        /// <summary>
        /// Both blacklist queries call the same database function with the argument 0 and filter it
        /// by TableName. BlackListID lands in column 3, which BlacklistRun reads, and the three
        /// Found columns are shown under headers naming each matching criterion.
        /// </summary>
        private const string CPRIVACY_BLACKLIST_ADRESSEN = @"SELECT TableName, __Org_RecordOID, ID, BlackListID, Namensinformation AS [Adressen], BlacklistFound1 AS [Name + Adresse in Blacklist], BlacklistFound2 AS [Adresse + EMail in Blacklist], BlacklistFound3 AS [Email + Name in Blacklist] FROM privacy.ufnGetAllBlackListRecordsForTable(0) WHERE TableName='Adressen' ORDER BY Namensinformation";
        /// <summary>
        /// Loads the addresses found in the blacklist for review. Its Tag Adressen is also the word
        /// used in BlacklistRun's result message.
        /// </summary>
        public void BlacklistAdressen(object obj)
        {
            string strCmd = CPRIVACY_BLACKLIST_ADRESSEN;

            DisplayInfo =
               @"Diese Adressen sind aufgrund von E-Mail-Adressen, Firmenname oder Adressdaten in der Blacklist gefunden worden. Bitte prüfen Sie diese.";
            Formular.pgeBlacklist.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                // DataGridRefresh combines this Tag with Blacklist to call BlacklistAdressen again
                // after a run.
                Formular.btnBlacklistRun.Tag = "Adressen";
                DataGridFill(strCmd, Formular.grdBlacklist);

                Formular.chkBlacklistSelectAll.Content = "Alle Auswählen (0/" + Formular.grdBlacklist.Items.Count.ToString() + ")";
                Formular.chkBlacklistSelectAll.IsChecked = false;
                Formular.chkBlacklistSelectAll.IsEnabled = true;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.BlacklistAdressen", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        private const string CPRIVACY_BLACKLIST_ANSPRECHPARTNER = @"SELECT TableName, __Org_RecordOID, ID, BlackListID, Namensinformation AS [Ansprechpartner], BlacklistFound1 AS [Name + Adresse in Blacklist], BlacklistFound2 AS [Adresse + EMail in Blacklist], BlacklistFound3 AS [Email + Name in Blacklist] FROM privacy.ufnGetAllBlackListRecordsForTable(0) WHERE TableName='Ansprechpartner' ORDER BY Namensinformation";
        public void BlacklistAnsprechpartner(object obj)
        { 
            string strCmd = CPRIVACY_BLACKLIST_ANSPRECHPARTNER;

            DisplayInfo =
                @"Diese Ansprechpartner sind aufgrund von E-Mail-Adressen, Firmenname, Name oder Adressdaten in der Blacklist gefunden worden. Bitte prüfen Sie diese.";
            Formular.pgeBlacklist.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Formular.btnBlacklistRun.Tag = "Ansprechpartner";
                DataGridFill(strCmd, Formular.grdBlacklist);

                Formular.chkBlacklistSelectAll.Content = "Alle Auswählen (0/" + Formular.grdBlacklist.Items.Count.ToString() + ")";
                Formular.chkBlacklistSelectAll.IsChecked = false;
                Formular.chkBlacklistSelectAll.IsEnabled = true;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.BlacklistAnsprechpartner", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        private void BlacklistRefresh(object obj)
        {
            DataGridRefresh(obj, "Blacklist");
        }
        /// <summary>
        /// Archives the blacklist entries behind the selected rows. Each distinct BlackListID is
        /// collected as a quoted literal, and every 100 distinct IDs an UPDATE sets Archiv,
        /// ArchiviertVon and ArchiviertAm in its own transaction. Several grid rows can share one
        /// blacklist ID, and the duplicate check skips the repeats. A SQL error rolls back only the
        /// current batch; earlier batches stay archived and the method returns.
        /// </summary>
        private void BlacklistRun(object obj)
        {
            int iBatchSize = 100;
            int iCountRecordsSuccessfulRemoved = 0;
            string strConcatenatedBlackListIDs = string.Empty;

            try
            {
                var DialogResult = MessageBox.Show("Wollen Sie diese Datensätze wirklich aus der Blacklist entfernt?", "Blacklist bereinigen", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (DialogResult == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    CountToBeDone = 0;
                    // The progress total counts selected rows, while iCount below counts distinct
                    // IDs.
                    CountToDo = Formular.grdBlacklist.SelectedItems.Count;
                    Formular.pbrStatus.Visibility = Visibility.Visible;
                    Formular.pbrStatus.Value = 0;
                    Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);
                    int iCount = 0;

                    foreach (DataRowView dv in Formular.grdBlacklist.SelectedItems)
                    {
                        // Single quotes are doubled because the ID is spliced into the IN list as
                        // a string literal.
                        string strBlackListID = dv[3].ToString().Replace("'", "''");
                        // The search includes the closing quote, so the ID 12 is not mistaken for
                        // an already collected 123.
                        if (strConcatenatedBlackListIDs.IndexOf(", '" + strBlackListID + "'") < 0)
                        {
                            strConcatenatedBlackListIDs += ", '" + strBlackListID + "'";
                            iCount++;
                            CountToBeDone = iCount;
                            Formular.pbrStatus.Value = iCount * 100 / CountToDo;
                            Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = iCount * 100 / CountToDo, DispatcherPriority.Background);

                            // 250 distinct IDs give UPDATEs of 100 and 100 inside the loop and 50
                            // after it. With exactly 200, the remainder is empty and the final
                            // block is skipped.
                            if (iCount == iBatchSize)
                            {
                                // Drops the leading separator, turning , 'a', 'b' into 'a', 'b'.
                                if (strConcatenatedBlackListIDs.Substring(0, 2) == ", ") strConcatenatedBlackListIDs = strConcatenatedBlackListIDs.Substring(2);
                                string strCmd = @"UPDATE Blacklist SET Archiv = 1, ArchiviertVon = @User, ArchiviertAm = GETDATE() WHERE ID IN (" + strConcatenatedBlackListIDs + ")";
                                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                                {
                                    cnn.Open();
                                    using (SqlTransaction trn = cnn.BeginTransaction())
                                    {
                                        try
                                        {
                                            using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                                            {
                                                cmd.Parameters.AddWithValue("@User", orgDatabase.Users.CurrentUser.Name);
                                                cmd.ExecuteNonQuery();
                                                trn.Commit();
                                            }
                                            strConcatenatedBlackListIDs = string.Empty;
                                            iCountRecordsSuccessfulRemoved = iCountRecordsSuccessfulRemoved + iCount;
                                            iCount = 0;
                                        }
                                        catch (Exception ex)
                                        {
                                            trn.Rollback();
                                            MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.BlacklistRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                            return;
                                        }
                                    }

                                    cnn.Close();
                                }
                            }
                        }
                    }
                    if (iCount > 0)
                    {
                        CountToBeDone = CountToDo;
                        Formular.pbrStatus.Value = Formular.pbrStatus.Maximum;
                        Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = Formular.pbrStatus.Maximum, DispatcherPriority.Background);

                        if (strConcatenatedBlackListIDs.Substring(0, 2) == ", ") strConcatenatedBlackListIDs = strConcatenatedBlackListIDs.Substring(2);
                        string strCmd = @"UPDATE Blacklist SET Archiv = 1, ArchiviertVon = @User, ArchiviertAm = GETDATE() WHERE ID IN (" + strConcatenatedBlackListIDs + ")";
                        using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                        {
                            cnn.Open();
                            using (SqlTransaction trn = cnn.BeginTransaction())
                            {
                                try
                                {
                                    using (SqlCommand cmd = new SqlCommand(strCmd, cnn, trn))
                                    {
                                        cmd.Parameters.AddWithValue("@User", orgDatabase.Users.CurrentUser.Name);
                                        cmd.ExecuteNonQuery();
                                        trn.Commit();
                                    }
                                    strConcatenatedBlackListIDs = string.Empty;
                                    iCountRecordsSuccessfulRemoved = iCountRecordsSuccessfulRemoved + iCount;
                                    iCount = 0;
                                }
                                catch (Exception ex)
                                {
                                    trn.Rollback();
                                    MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.BlacklistRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                    return;
                                }
                            }

                            cnn.Close();
                        }
                    }
                    BlacklistRefresh(obj);
                    orgApplication.Refresh();

                    // The message counts selected rows (CountToDo), which is more than the
                    // archived entries when rows shared an ID.
                    var strMessage = CountToDo.ToString() + " " + Formular.btnBlacklistRun.Tag.ToString() + " wurden aus der Blacklist entfernt, da Sie der wiederholten Kontaktaufnahme zugestimmt haben. Denken Sie an den Nachweis!";
                    MessageBox.Show(strMessage, "Blacklist bereinigen", MessageBoxButton.OK, MessageBoxImage.Information);
                    Mouse.OverrideCursor = null;
                    Formular.pbrStatus.Visibility = Visibility.Hidden;
                }
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                Formular.pbrStatus.Visibility = Visibility.Hidden;
                MessageBox.Show(ex.Message, "Exception MainViewModel.BlacklistRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region Classify Methods
        /// <summary>
        /// Builds the classification query for unclassified addresses (empty Rechtsperson) from two
        /// tests: P, a value in An, Titel or Vorname, and L, a legal-form term in Name.
        /// NatuerlichePerson selects P and not L, JuristischePerson selects L and not P, and Andere
        /// selects the two mixed cases, so the three lists never overlap. An unknown type, an empty
        /// term list or an exception yields an empty string.
        /// </summary>
        private string GetClassifySQL(string psTyp)
        {
            string strWhere = "";
            string strOrselvor = "";
            string strOrselnach = "";
            string rtnCmdSQL = "";
            string[] strExcludeAttributes = null;

            try
            {
                // NaturalPersonNotNatural
                strOrselvor = GetJurisPersonenAttributes();
                if (strOrselvor != "")
                {
                    // GetJurisPersonenAttributes joins the terms with comma and space, so
                    // splitting on the same separator restores them.
                    strExcludeAttributes = Regex.Split(strOrselvor, ", ");
                    foreach (string strVal in strExcludeAttributes)
                    {
                        // The space before the term means it must follow a space in Name: with
                        // GmbH, the name Muster GmbH matches, while a name starting with GmbH does
                        // not. Quotes inside a term are doubled for the SQL literal.
                        strOrselnach = strOrselnach + "(Name Like '% " + strVal.Replace("'", "''") + "%') OR ";
                    }
                    // With the defaults GmbH, AG and Ltd, the result is ((Name Like '% GmbH%') OR
                    // (Name Like '% AG%') OR (Name Like '% Ltd%')).
                    if (strOrselnach.Substring(strOrselnach.Length - 4, 4) == " OR ") strOrselnach = strOrselnach.Substring(0, strOrselnach.Length - 4);
                    strOrselnach = "(" + strOrselnach + ")";

                    switch (psTyp)
                    {
                        case "NatuerlichePerson":
                            strWhere = "WHERE ((ISNULL(An, '')<>'') OR (ISNULL(Titel, '')<>'') OR (ISNULL(Vorname, '')<>'')) AND NOT " + strOrselnach;
                            break;
                        case "JuristischePerson":
                            strWhere = "WHERE NOT ((ISNULL(An, '')<>'') OR (ISNULL(Titel, '')<>'') OR (ISNULL(Vorname, '')<>'')) AND " + strOrselnach;
                            break;
                        case "Andere":
                            strWhere = "WHERE ((((ISNULL(An, '')<>'') OR (ISNULL(Titel, '')<>'') OR (ISNULL(Vorname, '')<>'')) AND " + strOrselnach + ") OR (NOT (((ISNULL(An, '')<>'') OR (ISNULL(Titel, '')<>'') OR (ISNULL(Vorname, '')<>''))) AND NOT (" + strOrselnach + ")))";
                            break;
                        default:
                            return "";
                    }
                    // All three types share this column list, so ClassifyRun can read the ID from
                    // column 2 whichever list is shown.
                    rtnCmdSQL = "SELECT 'Adressen' AS Tablename, __Org_RecordOID, ID, LTRIM(RTRIM(Name + ' ' + ISNULL(Zusatz, ''))) AS [Name], An, Titel, Vorname FROM Adressen " + strWhere + " AND (ISNULL(Rechtsperson, '')='') ORDER BY [Name]";
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.GetClassifySQL", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                rtnCmdSQL = "";
            }
            return rtnCmdSQL;
        }
        /// <summary>
        /// Loads the natural-person list and preselects entry 0 of the accept-as list, the value
        /// ClassifyRun will write to Rechtsperson. An empty list disables the choice.
        /// </summary>
        public void ClassifyNatuerlichePerson(object obj)
        {
            string strCmd = GetClassifySQL("NatuerlichePerson");

            DisplayInfo =
                @"In der Liste werden alle Adressen aufgelistet, die" + Environment.NewLine +
                @"- einen Eintrag im Feld ""An"", ""Titel"" oder ""Vorname"" haben," + Environment.NewLine +
                @"- im Namen keinen der Begriffe """ + GetJurisPersonenAttributes() + @""" beinhalten und" + Environment.NewLine +
                @"- keiner Kategorie zugeordnet sind";
            Formular.pgeClassify.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {

                // The Tag is also the suffix DataGridRefresh uses, giving
                // ClassifyNatuerlichePerson on refresh.
                Formular.btnClassifyRun.Tag = "NatuerlichePerson";
                DataGridFill(strCmd, Formular.grdClassify);

                Formular.chkClassifySelectAll.Content = "Alle Auswählen (0/" + Formular.grdClassify.Items.Count.ToString() + ")";
                Formular.chkClassifySelectAll.IsChecked = false;

                if (Formular.grdClassify.Items.Count > 0)
                {
                    Formular.lstClassifyAcceptAs.IsEnabled = true;
                    Formular.lstClassifyAcceptAs.SelectedIndex = 0;
                }
                else
                {
                    Formular.lstClassifyAcceptAs.IsEnabled = false;
                    Formular.lstClassifyAcceptAs.SelectedIndex = -1;
                }

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.ClassifyNatuerlichePerson", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Loads the legal-person list and preselects entry 1 of the accept-as list when there are
        /// rows.
        /// </summary>
        public void ClassifyJuristischePerson(object obj)
        {
            string strCmd = GetClassifySQL("JuristischePerson");

            DisplayInfo =
                @"In der Liste werden alle Adressen aufgelistet, die" + Environment.NewLine +
                @"- keinen Eintrag im Feld ""An"", ""Titel"" und ""Vorname"" haben," + Environment.NewLine +
                @"- im Namen einen der Begriffe """ + GetJurisPersonenAttributes() + @""" beinhalten und" + Environment.NewLine +
                @"- keiner Kategorie zugeordnet sind";
            Formular.pgeClassify.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {

                Formular.btnClassifyRun.Tag = "JuristischePerson";
                DataGridFill(strCmd, Formular.grdClassify);

                Formular.chkClassifySelectAll.Content = "Alle Auswählen (0/" + Formular.grdClassify.Items.Count.ToString() + ")";
                Formular.chkClassifySelectAll.IsChecked = false;

                if (Formular.grdClassify.Items.Count > 0)
                {
                    Formular.lstClassifyAcceptAs.IsEnabled = true;
                    Formular.lstClassifyAcceptAs.SelectedIndex = 1;
                }
                else
                {
                    Formular.lstClassifyAcceptAs.IsEnabled = false;
                    Formular.lstClassifyAcceptAs.SelectedIndex = -1;
                }

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.ClassifyJuristischePerson", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Loads the mixed cases. No value is suggested here: the accept-as list is disabled and
        /// its selection cleared.
        /// </summary>
        public void ClassifyAndere(object obj)
        {
            string strCmd = GetClassifySQL("Andere");

            DisplayInfo =
                @"In der Liste werden alle Adressen aufgelistet, die" + Environment.NewLine +
                @"- weder als natürliche noch als juristische Person automatisch erkannt werden und" + Environment.NewLine +
                @"- keiner Kategorie zugeordnet sind";
            Formular.pgeClassify.Tag = DisplayInfo;

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {

                Formular.btnClassifyRun.Tag = "Andere";
                DataGridFill(strCmd, Formular.grdClassify);

                Formular.chkClassifySelectAll.Content = "Alle Auswählen (0/" + Formular.grdClassify.Items.Count.ToString() + ")";
                Formular.chkClassifySelectAll.IsChecked = false;

                Formular.lstClassifyAcceptAs.IsEnabled = false;
                Formular.lstClassifyAcceptAs.SelectedIndex = -1;

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.ClassifyAndere", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        public void ClassifyRefresh(object obj)
        {
            DataGridRefresh(obj, "Classify");
        }
        /// <summary>
        /// Writes the chosen accept-as text into Rechtsperson of all selected addresses, 400 IDs
        /// per UPDATE, each batch in its own transaction. ModifiziertAm and ModifiziertDurch are
        /// set only when the host table has those fields. A SQL error rolls back the current batch
        /// and returns, so earlier batches stay written.
        /// </summary>
        private void ClassifyRun(object obj)
        {
            try
            {
                var DialogResult = MessageBox.Show("Wollen Sie diese Datensätze wirklich klassifizieren?", "Adressen klassifizieren", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (DialogResult == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    // The value is the Content text of the selected ComboBoxItem, so the item
                    // captions are exactly the values stored in Rechtsperson.
                    string strSQLvalue = ((ComboBoxItem)Formular.lstClassifyAcceptAs.SelectedItem).Content.ToString();
                    string strCmd = "UPDATE Adressen SET Rechtsperson=@Rechtsperson";
                    // Field checks against the host table decide the SET list once, before any
                    // batch is built.
                    if (orgDatabase.Tables["Adressen"].Fields.IsItem("ModifiziertAm")) strCmd += @", ModifiziertAm=GETDATE()";
                    if (orgDatabase.Tables["Adressen"].Fields.IsItem("ModifiziertDurch")) strCmd += @", ModifiziertDurch=@User";

                    int iCountSubsets = 0;
                    string strIDs = "";
                    int iCountAccepted = 0;
                    int iSubsetCounter = 0;
                    int iCountItemsAccepted = 0;
                    CountToBeDone = 0;
                    // Total used for the progress bar and as the divisor in the percentages below.
                    CountToDo = Formular.grdClassify.SelectedItems.Count;

                    Formular.pbrStatus.Visibility = Visibility.Visible;
                    Formular.pbrStatus.Value = 0;
                    Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = 0, DispatcherPriority.Background);
                    foreach (DataRowView dv in Formular.grdClassify.SelectedItems)
                    {
                        // IDs become quoted string literals with doubled quotes, e.g. 'A1','B2',
                        // unlike the unquoted list in DeleteSelectedRecords.
                        strIDs = strIDs + @"'" + dv[2].ToString().Replace("'", "''") + @"',";

                        iSubsetCounter++;
                        iCountItemsAccepted++;
                        // 950 selected rows give UPDATEs of 400, 400 and 150. After the first
                        // batch the bar shows 400*100/950 = 42, and the message reports 950.
                        if (iSubsetCounter == 400)
                        {
                            iCountSubsets++;
                            if (strIDs.Substring(strIDs.Length - 1) == ",") strIDs = strIDs.Substring(0, strIDs.Length - 1);

                            using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                            {
                                cnn.Open();
                                using (SqlTransaction trn = cnn.BeginTransaction())
                                {
                                    try
                                    {
                                        using (SqlCommand cmd = new SqlCommand(strCmd + @" WHERE ID IN (" + strIDs + @")", cnn, trn))
                                        {
                                            cmd.Parameters.AddWithValue("@Rechtsperson", strSQLvalue);
                                            // @User is added even when ModifiziertDurch is not in
                                            // the statement; SQL Server does not object to a
                                            // parameter the text never uses.
                                            cmd.Parameters.AddWithValue("@User", orgDatabase.Users.CurrentUser.Name);
                                            cmd.ExecuteNonQuery();
                                            trn.Commit();
                                            CountToBeDone = iCountSubsets * 400;
                                            Formular.pbrStatus.Value = iCountSubsets * 400 * 100 / CountToDo;
                                            Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = iCountSubsets * 400 * 100 / CountToDo, DispatcherPriority.Background);
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        trn.Rollback();
                                        MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.ClassifyRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                        return;
                                    }

                                    cnn.Close();
                                }
                            }

                            // The accepted count grows only after a batch has been committed.
                            iCountAccepted = iCountAccepted + iCountItemsAccepted;
                            iSubsetCounter = 0;
                            strIDs = "";
                            iCountItemsAccepted = 0;
                        }
                    }
                    if (strIDs.Length > 0)
                    {
                        if (strIDs.Substring(strIDs.Length - 1) == ",") strIDs = strIDs.Substring(0, strIDs.Length - 1);
                        using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                        {
                            cnn.Open();
                            using (SqlTransaction trn = cnn.BeginTransaction())
                            {
                                try
                                {
                                    using (SqlCommand cmd = new SqlCommand(strCmd + @" WHERE ID IN(" + strIDs + @")", cnn, trn))
                                    {
                                        cmd.Parameters.AddWithValue("@Rechtsperson", strSQLvalue);
                                        cmd.Parameters.AddWithValue("@User", orgDatabase.Users.CurrentUser.Name);
                                        cmd.ExecuteNonQuery();
                                        trn.Commit();
                                    }
                                }
                                catch (Exception ex)
                                {
                                    trn.Rollback();
                                    MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.ClassifyRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                    return;
                                }
                            }

                            cnn.Close();
                        }
                        // Adds the final partial batch, so iCountAccepted equals the selected
                        // count when every batch succeeded.
                        iCountAccepted = iCountAccepted + iCountItemsAccepted;
                    }
                    Mouse.OverrideCursor = null;

                    CountToBeDone = CountToDo;
                    Formular.pbrStatus.Value = Formular.pbrStatus.Maximum;
                    Formular.pbrStatus.Dispatcher.Invoke(() => Formular.pbrStatus.Value = Formular.pbrStatus.Maximum, DispatcherPriority.Background);
                    // Reloading applies the same filter on Rechtsperson, so the addresses just
                    // classified drop out of the list.
                    ClassifyRefresh(obj);
                    orgApplication.Refresh();
                    MessageBox.Show(iCountAccepted.ToString() + " Adressen wurden als \"" + strSQLvalue + "\" klassifiziert!", "Adressen klassifizieren", MessageBoxButton.OK, MessageBoxImage.Information);

                    Formular.pbrStatus.Visibility = Visibility.Hidden;
                }
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.ClassifyRun", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region Others Methods
        /// <summary>
        /// Activates table DSGVOFeldKonfigurationen
        /// </summary>
        /// <param name="obj"></param>
        private void DSGVOFeldKonfigurationen(object obj)
        {
            // Nothing happens when the database has no such table.
            if (orgDatabase.Tables.IsItem("DSGVOFeldKonfigurationen")) orgApplication.ActiveTable = orgDatabase.Tables["DSGVOFeldKonfigurationen"];
        }
        #endregion

        #region Settings Methods
        /// <summary>
        /// Persists the form values; WriteSettings then reloads them and disables the Apply button.
        /// </summary>
        private void SettingApply(object obj)
        {
            WriteSettings();
        }
        /// <summary>
        /// Discards edits by rereading the stored values into the properties and their Saved
        /// copies, then disables Apply.
        /// </summary>
        private void SettingRestore(object obj)
        {
            ReadSettings();
            Formular.btnSettingApply.IsEnabled = false;
        }
        /// <summary>
        /// Loads every setting into its property and copies it into the matching Saved field. A
        /// missing persist variable or table property is created with the default given here, e.g.
        /// 24 months for activities and 132 for invoices. The first failing read stops the
        /// remaining reads and is reported.
        /// </summary>
        public void ReadSettings()
        {
            try
            {
                // privacyDeleteAddressActiMonths
                PersisVarPrivacyDeleteAddressActiMonths = ReadPersistVarSetting("PrivacyDeleteAddressActiMonths", 24);
                PersisVarPrivacyDeleteAddressActiMonthsSaved = PersisVarPrivacyDeleteAddressActiMonths;

                // privacyDeleteAddressInvoMonths
                PersisVarPrivacyDeleteAddressInvoMonths = ReadPersistVarSetting("PrivacyDeleteAddressInvoMonths", 132);
                PersisVarPrivacyDeleteAddressInvoMonthsSaved = PersisVarPrivacyDeleteAddressInvoMonths;

                // privacyDeleteAddressPrjIMonths
                PersisVarPrivacyDeleteAddressPrjIMonths = ReadPersistVarSetting("PrivacyDeleteAddressPrjIMonths", 24);
                PersisVarPrivacyDeleteAddressPrjIMonthsSaved = PersisVarPrivacyDeleteAddressPrjIMonths;

                // privacyDeleteAddressAddIMonths
                PersisVarPrivacyDeleteAddressAddIMonths = ReadPersistVarSetting("PrivacyDeleteAddressAddIMonths", 12);
                PersisVarPrivacyDeleteAddressAddIMonthsSaved = PersisVarPrivacyDeleteAddressAddIMonths;

                // privacydeleteProcessMonths
                PersisVarPrivacyDeleteProcessMonths = ReadPersistVarSetting("PrivacyDeleteProcessMonths", 60);
                PersisVarPrivacyDeleteProcessMonthsSaved = PersisVarPrivacyDeleteProcessMonths;

                // privacyDeleteActivityMonths
                PersisVarPrivacyDeleteActivityMonths = ReadPersistVarSetting("PrivacyDeleteActivityMonths", 60);
                PersisVarPrivacyDeleteActivityMonthsSaved = PersisVarPrivacyDeleteActivityMonths;

                // privacyDeletePersonalplanungMonths
                PersisVarPrivacyDeletePersonalplanungMonths = ReadPersistVarSetting("PrivacyDeletePersonalplanungMonths", 60);
                PersisVarPrivacyDeletePersonalplanungMonthsSaved = PersisVarPrivacyDeletePersonalplanungMonths;

                // persisVarPELDEVEX_CleanCallLog
                PersisVarPELDEVEX_CleanCallLog = ReadPersistVarSetting("PELDEVEX_CleanCallLog", false);
                PersisVarPELDEVEX_CleanCallLogSaved = PersisVarPELDEVEX_CleanCallLog;

                // persisVarPELDEVEX_CleanCallLogAfterDays
                PersisVarPELDEVEX_CleanCallLogAfterDays = ReadPersistVarSetting("PELDEVEX_CleanCallLogAfterDays", "30");
                PersisVarPELDEVEX_CleanCallLogAfterDaysSaved = PersisVarPELDEVEX_CleanCallLogAfterDays;

                // privacyCommandTimeout
                PersisVarPrivacyCommandTimeout = ReadPersistVarSetting("PrivacyCommandTimeout", _maxStringLength);
                PersisVarPrivacyCommandTimeoutSaved = PersisVarPrivacyCommandTimeout;

                // Table prop Adressen privacyAskForCleaning
                TablePropAdressenPrivacyAskForCleaning = ConvertStringToBool(ReadTableSetting(orgDatabase.Tables["Adressen"], "PrivacyAskForCleaning", "True"));
                TablePropAdressenPrivacyAskForCleaningSaved = TablePropAdressenPrivacyAskForCleaning;

                // Table prop Ansprechpartner privacyAskForCleaning
                TablePropAnsprechpartnerPrivacyAskForCleaning = ConvertStringToBool(ReadTableSetting(orgDatabase.Tables["Ansprechpartner"], "PrivacyAskForCleaning", "True"));
                TablePropAnsprechpartnerPrivacyAskForCleaningSaved = TablePropAnsprechpartnerPrivacyAskForCleaning;

                // Table prop Mitarbeiter privacyAskForCleaning
                TablePropMitarbeiterPrivacyAskForCleaning = ConvertStringToBool(ReadTableSetting(orgDatabase.Tables["PGM22000_PzeMitarbeiter"], "PrivacyAskForCleaning", "True"));
                TablePropMitarbeiterPrivacyAskForCleaningSaved = TablePropMitarbeiterPrivacyAskForCleaning;

                // Table prop Adressen RegKarteDSVerfuegbarkeit
                TablePropAdressenRegKarteDSVerfuegbarkeit = ConvertStringToBool(ReadTableSetting(orgDatabase.Tables["Adressen"], "RegKarteDSVerfuegbarkeit", "False"));
                TablePropAdressenRegKarteDSVerfuegbarkeitSaved = TablePropAdressenRegKarteDSVerfuegbarkeit;

                // persisVarBlacklistActivated
                PersVarBlacklistActivated = ReadPersistVarSetting("g_BlacklistActivated", true);
                PersVarBlacklistActivatedSaved = PersVarBlacklistActivated;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ReadSettings", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

        }
        /// <summary>
        /// Writes the current values, read straight from the form controls, back to persist
        /// variables and table properties, then calls SettingRestore to reload them and disable
        /// Apply. The month and timeout boxes go through Convert.ToInt32, so non-numeric text
        /// throws a FormatException: settings written before that point stay saved, the rest are
        /// skipped and the reload does not happen.
        /// </summary>
        public void WriteSettings()
        {
            try
            {
                // privacyDeleteAddressActiMonths
                WritePersistVarSetting("PrivacyDeleteAddressActiMonths", Convert.ToInt32(Formular.txtDeleteAddressActiMonths.Text));

                // privacyDeleteAddressInvoMonths
                WritePersistVarSetting("PrivacyDeleteAddressInvoMonths", Convert.ToInt32(Formular.txtDeleteAddressInvoMonths.Text));

                // privacyDeleteAddressPrjIMonths
                WritePersistVarSetting("PrivacyDeleteAddressPrjIMonths", Convert.ToInt32(Formular.txtDeleteAddressPrjIMonths.Text));

                // privacyDeleteAddressAddIMonths
                WritePersistVarSetting("PrivacyDeleteAddressAddIMonths", Convert.ToInt32(Formular.txtDeleteAddressAddIMonths.Text));

                // privacyDeleteProcessMonths
                WritePersistVarSetting("PrivacyDeleteProcessMonths", Convert.ToInt32(Formular.txtDeleteProcessMonths.Text));

                // privacyDeleteActivityMonths
                WritePersistVarSetting("PrivacyDeleteActivityMonths", Convert.ToInt32(Formular.txtDeleteActivityMonths.Text));

                // privacyDeletePersonalplanungMonths
                WritePersistVarSetting("PrivacyDeletePersonalplanungMonths", Convert.ToInt32(Formular.txtDeletePersonalplanungMonths.Text));

                // persisVarPELDEVEX_CleanCallLogAfterDays
                WritePersistVarSetting("PELDEVEX_CleanCallLogAfterDays", Formular.txtPELDEVEX_CleanCallLogAfterDays.Text);

                // persisVarPELDEVEX_CleanCallLog
                WritePersistVarSetting("PELDEVEX_CleanCallLog", Formular.chkPELDEVEX_CleanCallLog.IsChecked);

                // persisVarBlacklistActivated
                WritePersistVarSetting("g_BlacklistActivated", Formular.chkBlacklistActivated.IsChecked);

                // persiVarPrivacyCommandTimeout
                WritePersistVarSetting("PrivacyCommandTimeout", Convert.ToInt32(Formular.txtCommandTimeout.Text));

                // Table Adressen prop RegKarteDSVerfuegbarkeit
                WriteTableSetting(orgDatabase.Tables["Adressen"], "RegKarteDSVerfuegbarkeit", ConvertBoolToString((bool)Formular.chkRegKarteDSVerfuegbarkeit.IsChecked));

                // Table Adressen prop PrivacyAskForCleaning
                WriteTableSetting(orgDatabase.Tables["Adressen"], "PrivacyAskForCleaning", ConvertBoolToString((bool)Formular.chkCleanAdressenPrivacyAskForCleaning.IsChecked));

                // Table Ansprechpartner prop PrivacyAskForCleaning
                WriteTableSetting(orgDatabase.Tables["Ansprechpartner"], "PrivacyAskForCleaning", ConvertBoolToString((bool)Formular.chkCleanAnsprechpartnerPrivacyAskForCleaning.IsChecked));

                // Table PGM22000_PzeMitarbeiter prop PrivacyAskForCleaning
                WriteTableSetting(orgDatabase.Tables["PGM22000_PzeMitarbeiter"], "PrivacyAskForCleaning", ConvertBoolToString((bool)Formular.chkCleanMitarbeiterPrivacyAskForCleaning.IsChecked));

                // Rereading brings the properties and their Saved copies in line with what was
                // just written.
                SettingRestore(null);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.WriteSettings", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region LowLevel
        /// <summary>
        /// open database and log on the user
        /// </summary>
        /// <param name="sPath"></param>
        /// <param name="sUser"></param>
        /// <param name="sPassword"></param>
        /// <param name="openOptions"></param>
        /// <returns></returns>
        private braraVio.Interop.DbServer.Database OpenDatabase(string sPath, string sUser, string sPassword, int openOptions)
        {
            try
            {
                Server objOrgDbServer = new Server();
                return objOrgDbServer.Open(sPath, sUser + "1", sPassword, (OrgDbOpenEnum)openOptions);
                 
            }
            catch (Exception ex)
            {
                throw new ApplicationException("open database error", ex);
            }
        }
        #endregion
        #region DisplayInfo
        private string _displayInfo = ""; // Info which is displayed on the first page
        /// <summary>
        /// Explanation text of the last loaded list. Each loader sets it before filling its grid,
        /// and the setter raises PropertyChanged on every assignment.
        /// </summary>
        public string DisplayInfo
        {
            get
            {
                return _displayInfo;
            }
            set
            {
                _displayInfo = value;
                OnPropertyChanged("DisplayInfo");
            }
        }
        #endregion

        #region Exit
        /// <summary>
        /// An enabled Apply button is taken as the sign of unsaved settings. Yes saves and then
        /// closes, No closes without saving.
        /// </summary>
        private void Exit(object obj)
        {
            if (Formular.btnSettingApply.IsEnabled)
            {
                var DialogResult = MessageBox.Show("Wollen Sie die Änderungen der Einstellungen übernehmen?", "Einstellungen", MessageBoxButton.YesNo, MessageBoxImage.Question);
                switch (DialogResult)
                {
                    case MessageBoxResult.Yes:
                        WriteSettings();
                        Formular.Close();
                        break;
                    case MessageBoxResult.No:
                        Formular.Close();
                        break;
                }
            }
            else
            {
                Formular.Close();
            }
        }
        #endregion

        #region SelectedItemDoubleClick Methods
        /// <summary>
        /// Opens the double-clicked row. On the external tab, column 0 is a file path started
        /// through Process.Start. On the other tabs, columns 0 and 1 give the host table and record
        /// OID for PositionRecordset. The call-log summary row is skipped because it stands for no
        /// record.
        /// </summary>
        private void SelectedItemDoubleClick(object obj)
        {
            try
            {
                DataGrid pdg;
                TabItem pti = (TabItem)Formular.tabControl.SelectedItem;
                switch (pti.Name)
                {
                    case "pgeDelete":
                        pdg = Formular.grdDelete;
                        break;
                    case "pgeExternal":
                        pdg = Formular.grdExternal;
                        break;
                    case "pgeClean":
                        pdg = Formular.grdClean;
                        break;
                    case "pgeBlacklist":
                        pdg = Formular.grdBlacklist;
                        break;
                    case "pgeClassify":
                        pdg = Formular.grdClassify;
                        break;
                    default:
                        return;
                }

                DataRowView drd = (DataRowView)pdg.SelectedItem;
                // Without a selected row there is nothing to open.
                if (drd == null) return;
                string pstrTableName = drd.Row[0].ToString();
                string pstrRecordOId = drd.Row[1].ToString();

                if (pti.Name == "pgeExternal")
                {
                    string psPath = pstrTableName;
                    if (File.Exists(psPath))
                    {
                        Process.Start(psPath);
                    }
                    else
                    {
                        MessageBox.Show("Datei '" + psPath + "' ist nicht vorhanden!", "", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                }
                else
                {
                    if (pstrTableName != "PELDEVEX_CallLog")
                    {
                        PositionRecordset(pstrTableName, pstrRecordOId);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.SelectedItemDoubleClick", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region MarkSelectedItems Methods
        /// <summary>
        /// Marks the selected rows in the host table. Each record OID is wrapped in braces, the
        /// list is turned into a string array and handed to SetMarkedRecords with normal user
        /// marks. The table name is taken from the rows; the external tab is not handled, so its
        /// rows cannot be marked.
        /// </summary>
        private void MarkSelectedItems(object obj)
        {
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                DataGrid pdg;
                TabItem pti = (TabItem)Formular.tabControl.SelectedItem;
                string strTableName = "";
                switch (pti.Name)
                {
                    case "pgeDelete":
                        pdg = Formular.grdDelete;
                        break;
                    case "pgeClean":
                        pdg = Formular.grdClean;
                        break;
                    case "pgeBlacklist":
                        pdg = Formular.grdBlacklist;
                        break;
                    case "pgeClassify":
                        pdg = Formular.grdClassify;
                        break;
                    default:
                        return;
                }

                string oList = "";
                foreach (DataRowView drd in pdg.SelectedItems)
                {
                    // Every row overwrites the name, so the last selected row decides the table;
                    // within one grid all rows share it.
                    strTableName = drd[0].ToString();
                    var value = "{" + drd[1].ToString() + "}";
                    oList = oList + value + ";";
                }
                // Two rows give {oid1};{oid2} once the trailing semicolon is removed, and Split
                // turns that back into two items.
                if (oList.Substring(oList.Length - 1) == ";") oList = oList.Substring(0, oList.Length - 1);

                if (!orgDatabase.Tables.IsItem(strTableName)) return;
                braraVio.Interop.DbServer.Table otbl = orgDatabase.Tables[strTableName];
                string[] items = oList.Split(';');
                // SetMarkedRecords takes an Array by reference, so the string array is passed
                // through an Array variable.
                Array markedItems = items;
                otbl.SetMarkedRecords(ref markedItems, OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL, OrgDbNavEnum.ORGDB_NAV_NORMAL);

                Mouse.OverrideCursor = null;
                // Reports the number of OIDs handed over, not a count confirmed by the host.
                MessageBox.Show(@"Es wurde " + items.Length.ToString() + " Datensätze markiert!", @"Markieren", MessageBoxButton.OK, MessageBoxImage.Information);
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.MarkSelectedItems", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        #endregion

        #region Methods Generell

        /// <summary>
        /// Aktualisiert ein Datagrid
        /// </summary>
        /// <param name="obj">Command parameter</param>
        /// <param name="psTyp">Typ der Grid</param>
        public void DataGridRefresh(object obj, string psTyp)
        {
            // Finds btn<Type>Run by name; its Tag holds the mode of the list loaded last on that
            // tab.
            Button btn = (Button)Formular.FindName("btn" + psTyp + "Run");
            if (btn != null)
            {
                string pstrMethod = btn.Tag.ToString();
                Type thisType = GetType(); // we'll call the method on the 'this' instance (this from this class)
                // The method name is the type plus the Tag, e.g. Delete and Adressen give
                // DeleteAdressen. GetMethod without binding flags finds only public methods, which
                // is why the list loaders are public.
                MethodInfo theMethod = thisType.GetMethod(psTyp + pstrMethod);
                theMethod.Invoke(this, new object[] { obj });
            }

        }
        /// <summary>
        /// Positioniert die Tabelle auf den angegebenen Datensatz und zeigt sie an.
        /// Ist der Datensatz nicht sichtbar, wird ein Hinweis angezeigt.
        /// </summary>
        /// <param name="pTableName">Tabellenname</param>
        /// <param name="pRecordOId">Datensatz-OID</param>
        public void PositionRecordset(string pTableName, string pRecordOId)
        {
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                if (!orgDatabase.Tables.IsItem(pTableName)) return;
                braraVio.Interop.DbServer.Table tblTest = orgDatabase.Tables[pTableName];
                // Host OIDs are looked up with surrounding braces, as in {oid}.
                string strRecordOID = "{" + pRecordOId + "}";

                // The table is made active only when FindOid reports that the record could be
                // reached.
                bool blnResult = tblTest.FindOid(strRecordOID, OrgDbNavEnum.ORGDB_NAV_NORMAL);
                if (blnResult)
                {
                    orgApplication.ActiveTable = tblTest;
                }
                else
                {
                    Mouse.OverrideCursor = null;
                    MessageBoxResult DialogResult = MessageBox.Show("Der Datensatz kann aufgrund von Sichtbarkeitseinschränkungen (Markierungen, Datensatzberechtigungen, Mandantenfilter) nicht angezeigt werden. Lassen Sie zunächst sowohl markierte als auch nicht markierte Datensätze anzeigen, schalten Sie den Mandantenfilter (falls vorhanden) aus und und versuchen Sie es erneut.\n\r\n\rFalls der Datensatz immer noch nicht angezeigt wird, dann ist seine Anzeige aufgrund von Datensatzberechtigungen nur bei der Anmeldung mit Datenbankverwaltungsrechten möglich.", "Datensatz positionieren", MessageBoxButton.OKCancel, MessageBoxImage.Question, MessageBoxResult.Cancel);
                    if (DialogResult == MessageBoxResult.OK)
                    {
                        // OK retries from the start, giving the user the chance to change marks or
                        // filters first. Cancel is the default button and ends the retries.
                        PositionRecordset(pTableName, pRecordOId);
                    }
                }

                Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                Mouse.OverrideCursor = null;
                MessageBox.Show(ex.Message, "Exception MainViewModel.PositionRecordset", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

        }
        /// <summary>
        /// Walks the host relations below a table depth-first and builds the SQL the delete
        /// procedure needs: one LEFT JOIN line per detail table, each aliased as its name plus _1,
        /// and a comma-separated list of those aliases. Quoted table names in each relation's
        /// SqlExpression are rewritten to the aliases, so each join refers to the aliased tables. A
        /// detail's own details are visited before its alias is appended.
        /// </summary>
        private void GetSQLTableRelationForbraraVioTable(braraVio.Interop.DbServer.Table ptTopTable, ref string psJoinString, ref string psSQLTableAliasNameList)
        {
            string s;

            foreach (Relation r in ptTopTable.DetailRelations)
            {
                s = r.DetailTable.Name + "_1";
                var strNeedle = _quote + r.DetailTable.Name + _quote;
                var strSubstitute = _quote + s + _quote;
                // Replaces the detail table's quoted name first; the parent's quoted name is
                // replaced next, so both ends of the relation point at _1 aliases.
                string t = r.SqlExpression.Replace(strNeedle, strSubstitute);

                strNeedle = _quote + ptTopTable.Name + _quote;
                strSubstitute = _quote + ptTopTable.Name + "_1" + _quote;
                t = t.Replace(strNeedle, strSubstitute);

                psJoinString = psJoinString + @"LEFT JOIN " + r.DetailTable.Name + @" AS " + s + @" ON " + t + "\r\n";

                if (r.DetailTable.DetailRelations.Count > 0)
                {
                    GetSQLTableRelationForbraraVioTable(r.DetailTable, ref psJoinString, ref psSQLTableAliasNameList);
                }
                // T with detail D, where D has detail E, gives the join lines for D and then E,
                // and the alias list E_1,D_1.
                if (psSQLTableAliasNameList == "") psSQLTableAliasNameList = s;
                else psSQLTableAliasNameList = psSQLTableAliasNameList + "," + s;
            }
        }
        private int ConvertBoolToInt(bool pbInput)
        {
            if (pbInput) return 1;
            else return 0;
        }
        /// <summary>
        /// Writes the spellings that ConvertStringToBool reads back.
        /// </summary>
        private string ConvertBoolToString(bool pbInput)
        {
            if (pbInput) return "True";
            else return "False";
        }
        /// <summary>
        /// Case-insensitive for true and its German form wahr. Any other text, including the empty
        /// string from a failed read, gives false.
        /// </summary>
        private bool ConvertStringToBool(string pbInput)
        {
            if (pbInput.ToLower() == "true" || pbInput.ToLower() == "wahr") return true;
            else return false;
        }
        /// <summary>
        /// Queues one employee for clean-up by calling privacy.spAddEmployeeToCleanUpList in its
        /// own transaction, always for the table PGM22000_PzeMitarbeiter with tenant 2 and batch 0.
        /// An empty OID is sent as NULL. Returns false after showing the error, true otherwise.
        /// </summary>
        private bool AddEmployeeToJobList(bool pbInstantCleanUp, bool pbDeleteCleanUpList, bool pbDeleteRecord, string psEmployeeID, string psEmployeeRecordOID)
        {
            int iBatchNo = 0;
            bool blnResult = true;

            try
            {
                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                {
                    cnn.Open();
                    using (SqlTransaction trn = cnn.BeginTransaction())
                    {
                        using (SqlCommand cmd = new SqlCommand("[privacy].[spAddEmployeeToCleanUpList]", cnn, trn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = _persisVarPrivacyCommandTimeout;
                            cmd.Parameters.Add("@InstantCleanUp", SqlDbType.Bit).Value = pbInstantCleanUp;
                            cmd.Parameters.Add("@DeleteCleanUpList", SqlDbType.Bit).Value = pbDeleteCleanUpList;
                            cmd.Parameters.Add("@DeleteRecord", SqlDbType.Bit).Value = pbDeleteRecord;
                            cmd.Parameters.Add("@TableName", SqlDbType.NChar).Value = "PGM22000_PzeMitarbeiter";
                            cmd.Parameters.Add("@TenantID", SqlDbType.Int).Value = Convert.ToInt32(2);
                            // new Guid accepts the OID with or without braces; text that is no
                            // Guid throws, reaches the outer catch and returns false.
                            if (psEmployeeRecordOID == "") cmd.Parameters.Add("@RecordOID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                            else cmd.Parameters.Add("@RecordOID", SqlDbType.UniqueIdentifier).Value = new Guid(psEmployeeRecordOID);
                            cmd.Parameters.Add("@RecordID", SqlDbType.NVarChar).Value = psEmployeeID;
                            cmd.Parameters.Add("@BatchNo", SqlDbType.Int).Value = iBatchNo;
                            cmd.Parameters.Add("@braraVioUser", SqlDbType.NVarChar).Value = orgDatabase.Users.CurrentUser.Name;

                            try
                            {
                                cmd.ExecuteNonQuery();
                                trn.Commit();
                                blnResult = true;
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.AddEmployeeToJobList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                blnResult = false;
                            }
                        }
                    }

                    cnn.Close();
                }
                return blnResult;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.AddEmployeeToJobList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }
        }
        private bool AddContactToJobList(bool pbInstantCleanUp, bool pbDeleteCleanUpListForCurrentSPID, bool pbDeleteCleanUpList, bool pbDeleteRecord, string psAddressID, string psContactID, string psContactRecordOID, string psTableName, string psActionType = "Clean", bool pbCleanUpAllAddressContacts = false)
        {
            int iBatchNo = 0;
            bool blnResult = true;

            try
            {
                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                {
                    cnn.Open();
                    using (SqlTransaction trn = cnn.BeginTransaction())
                    {
                        using (SqlCommand cmd = new SqlCommand("[privacy].[spAddToCleanUpList]", cnn, trn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = _persisVarPrivacyCommandTimeout;
                            cmd.Parameters.Add("@InstantCleanUp", SqlDbType.Bit).Value = pbInstantCleanUp;
                            cmd.Parameters.Add("@DeleteCleanUpListForCurrentSPID", SqlDbType.Bit).Value = pbDeleteCleanUpListForCurrentSPID;
                            cmd.Parameters.Add("@DeleteCleanUpList", SqlDbType.Bit).Value = pbDeleteCleanUpList;
                            cmd.Parameters.Add("@DeleteRecord", SqlDbType.Bit).Value = pbDeleteRecord;
                            cmd.Parameters.Add("@TableName", SqlDbType.NChar).Value = psTableName;
                            cmd.Parameters.Add("@TenantID", SqlDbType.Int).Value = Convert.ToInt32(2);
                            if (psContactRecordOID == "") cmd.Parameters.Add("@RecordOID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                            else cmd.Parameters.Add("@RecordOID", SqlDbType.UniqueIdentifier).Value = new Guid(psContactRecordOID);
                            cmd.Parameters.Add("@RecordID", SqlDbType.NVarChar).Value = psContactID;
                            cmd.Parameters.Add("@BatchNo", SqlDbType.Int).Value = iBatchNo;
                            cmd.Parameters.Add("@braraVioUser", SqlDbType.NVarChar).Value = orgDatabase.Users.CurrentUser.Name;
                            cmd.Parameters.Add("@AddressID", SqlDbType.NVarChar).Value = psAddressID;
                            cmd.Parameters.Add("@CleanUpAllAddressContacts", SqlDbType.Bit).Value = pbCleanUpAllAddressContacts;
                            cmd.Parameters.Add("@ActionType", SqlDbType.NVarChar).Value = psActionType;

                            try
                            {
                                cmd.ExecuteNonQuery();
                                trn.Commit();
                                blnResult = true;
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.AddContactToJobList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                blnResult = false;
                            }
                        }
                    }

                    cnn.Close();
                }
                return blnResult;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.AddContactToJobList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }
        }
        private bool AddDeleteRecordsInTable(string psTopTableName, string psTopTableAliasName, string psDeleteTableAliasNames, string psTableJoinStatement, string psTopTableIDColumnName, string psTopTableIDColumnValues, ref int piRecordsDeleted)
        {
            bool blnResult = true;

            try
            {
                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                {
                    cnn.Open();
                    using (SqlTransaction trn = cnn.BeginTransaction())
                    {
                        using (SqlCommand cmd = new SqlCommand("[privacy].[spDeleteRecordsInTable]", cnn, trn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = _persisVarPrivacyCommandTimeout;
                            cmd.Parameters.Add("@TopTableName", SqlDbType.NChar).Value = psTopTableName;
                            cmd.Parameters.Add("@TopTableAliasName", SqlDbType.NChar).Value = psTopTableAliasName;
                            cmd.Parameters.Add("@DeleteTableAliasNames", SqlDbType.NChar).Value = psDeleteTableAliasNames;
                            cmd.Parameters.Add("@TableJoinStatement", SqlDbType.NChar).Value = psTableJoinStatement;
                            cmd.Parameters.Add("@TopTableIDColumnName", SqlDbType.NChar).Value = psTopTableIDColumnName;
                            cmd.Parameters.Add("@TopTableIDColumnValues", SqlDbType.NChar).Value = psTopTableIDColumnValues;
                            SqlParameter paramOut1 = new SqlParameter();
                            paramOut1.ParameterName = "@RecordsDeleted";
                            paramOut1.DbType = DbType.Int32;
                            paramOut1.Direction = ParameterDirection.Output;
                            cmd.Parameters.Add(paramOut1);
                            SqlParameter paramOut2 = new SqlParameter();
                            paramOut2.ParameterName = "@ReturnText";
                            // A variable-length output parameter needs an explicit size; 4000
                            // characters is the room left for the returned text.
                            paramOut2.Size = 4000;
                            paramOut2.DbType = DbType.String;
                            paramOut2.Direction = ParameterDirection.Output;
                            cmd.Parameters.Add(paramOut2);

                            try
                            {
                                cmd.ExecuteNonQuery();
                                // A NULL output would make this cast throw, which lands in the
                                // catch below and rolls the batch back.
                                piRecordsDeleted = (int)cmd.Parameters["@RecordsDeleted"].Value;
                                var strReturnText = (string)cmd.Parameters["@ReturnText"].Value;
                                if (strReturnText == "OK")
                                {
                                    trn.Commit();
                                    blnResult = true;
                                }
                                else
                                {
                                    trn.Rollback();
                                    blnResult = false;
                                    MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + strReturnText, "Exception MainViewModel.AddDeleteRecordsInTable", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                    blnResult = false;
                                }
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.AddDeleteRecordsInTable", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                blnResult = false;
                            }
                        }
                    }

                    cnn.Close();
                }
                return blnResult;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.AddDeleteRecordsInTable", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }
        }
        /// <summary>
        /// Asks privacy.spProcessCleanUpList to process the queue for the current user name,
        /// passing NULL for SPID and batch and true for deleting the list. On a SQL error the
        /// transaction is rolled back, the progress bar turns red and false is returned.
        /// </summary>
        private bool ProcessCleanUpList()
        {
            bool blnResult = true;

            try
            {
                using (SqlConnection cnn = new SqlConnection(_orgDatabaseConnectionString))
                {
                    cnn.Open();
                    using (SqlTransaction trn = cnn.BeginTransaction())
                    {
                        using (SqlCommand cmd = new SqlCommand("[privacy].[spProcessCleanUpList]", cnn, trn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.CommandTimeout = _persisVarPrivacyCommandTimeout;
                            cmd.Parameters.Add("@braraVioUser", SqlDbType.NChar).Value = orgDatabase.Users.CurrentUser.Name;
                            cmd.Parameters.Add("@SPID", SqlDbType.Int).Value = DBNull.Value;
                            cmd.Parameters.Add("@BatchNo", SqlDbType.Int).Value = DBNull.Value;
                            cmd.Parameters.Add("@DeleteCleanUpListForCurrentSPID", SqlDbType.Bit).Value = false;
                            cmd.Parameters.Add("@DeleteCleanUpList", SqlDbType.Bit).Value = true;
                            

                            try
                            {
                                cmd.ExecuteNonQuery();
                                trn.Commit();
                                blnResult = true;
                            }
                            catch (Exception ex)
                            {
                                trn.Rollback();
                                Formular.pbrStatus.Foreground = Brushes.Red;
                                MessageBox.Show("SQL-Error:" + "\n\r" + "\n\r" + ex.Message, "Exception MainViewModel.ProcessCleanUpList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                                blnResult = false;
                            }
                        }
                    }

                    cnn.Close();
                }
                return blnResult;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ProcessCleanUpList", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

        }
        /// <summary>
        /// Turns the host's OLE DB style connection string into one that SqlConnection accepts. The
        /// builder parses it, the Provider key, which SqlConnection rejects, is removed, and
        /// Connection Timeout is replaced by 30 seconds. For example, Provider=X;Data
        /// Source=S;Initial Catalog=D keeps Data Source and Initial Catalog and gains Connection
        /// Timeout=30.
        /// </summary>
        public string GetSqlConnectionString(string psOrgDatabaseConnectionString)
        {
            OleDbConnectionStringBuilder ocnnString = new OleDbConnectionStringBuilder() { ConnectionString = psOrgDatabaseConnectionString };
            ocnnString.Remove("provider");
            ocnnString.Remove("Connection Timeout");
            ocnnString.Add("Connection Timeout", _maxStringLength);

            return ocnnString.ConnectionString;
        }
        /// <summary>
        /// Reads a text property of a host table, with the name truncated to 30 characters. A
        /// missing property with a non-empty default is created with that default, so the next read
        /// finds it; an empty default creates nothing. Any error is shown and yields an empty
        /// string, which ConvertStringToBool reads as false.
        /// </summary>
        private string ReadTableSetting(braraVio.Interop.DbServer.Table pTable, string psSetting, string psDefault = "")
        {
            string strSetting = psSetting;
            try
            {
                if (strSetting.Length > _maxStringLength) strSetting = strSetting.Substring(0, _maxStringLength);
                if (pTable.Properties.IsItem(strSetting))
                {
                    return (string)pTable.Properties[strSetting].Value;
                }
                else
                {
                    if (psDefault.Length > 0) WriteTableSetting(pTable, strSetting, psDefault);
                    return psDefault;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ReadTableSetting", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return "";
            }
        }
        /// <summary>
        /// Creates the property when it is missing and otherwise assigns the value. Names are
        /// truncated to 30 characters, as in ReadTableSetting, so both methods address the same
        /// property.
        /// </summary>
        private void WriteTableSetting(braraVio.Interop.DbServer.Table pTable, string psSetting, string psValue = "")
        {
            string strSetting = psSetting;
            try
            {
                if (strSetting.Length > _maxStringLength) strSetting = psSetting.Substring(0, _maxStringLength);
                if (pTable.Properties.IsItem(strSetting))
                {
                    if (pTable.Properties[strSetting].Value != psValue) pTable.Properties[strSetting].Value = psValue;
                }
                else
                {
                    pTable.Properties.Create(strSetting, psValue);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.WriteTableSetting", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }
        /// <summary>
        /// Reads a persist variable through the database parser and returns it as dynamic, so the
        /// caller's property type decides the conversion. A missing variable is created from the
        /// default when the default's text form is non-empty, and the default is returned; false
        /// qualifies because its text is False. On error the method returns an empty string after
        /// the message.
        /// </summary>
        private dynamic ReadPersistVarSetting(string psSetting, dynamic pdDefault)
        {
            string strSetting = psSetting;
            try
            {
                if (strSetting.Length > _maxStringLength) strSetting = strSetting.Substring(0, _maxStringLength);
                dynamic rtnValue;
                if (orgDatabase.Parser.PersistVars.IsItem(strSetting))
                {
                    rtnValue = orgDatabase.Parser.PersistVars[strSetting].Value;
                }
                else
                {
                    // The ?? operator guards against a null text form. A default of 24 gives "24"
                    // and is written, while an empty string is not.
                    string strValue = Convert.ToString(pdDefault)??"";
                    if (strValue.Length > 0)
                    {
                        WritePersistVarSetting(strSetting, pdDefault);
                    }
                    rtnValue = pdDefault;
                }
                return rtnValue;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ReadPersistVarSetting", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return "";
            }
        }
        /// <summary>
        /// Updates an existing persist variable, or creates one typed after the value. Only bool,
        /// int and string values create a variable; a check box's nullable bool that has a value
        /// arrives boxed as bool. Values of other types fall through without creating anything.
        /// </summary>
        private void WritePersistVarSetting(string psSetting, dynamic pdValue)
        {
            string strSetting = psSetting;
            try
            {
                if (strSetting.Length > _maxStringLength) strSetting = psSetting.Substring(0, _maxStringLength);
                if (orgDatabase.Parser.PersistVars.IsItem(strSetting))
                {
                    PersistVar pv = orgDatabase.Parser.PersistVars[strSetting];
                    if (pv.Value != pdValue) pv.Value = pdValue;
                }
                else
                {
                    if (pdValue.GetType() == typeof(bool))
                    {
                        bool blnValue = Convert.ToBoolean(pdValue);
                        orgDatabase.Parser.PersistVars.Create(strSetting, blnValue);
                    }
                    else
                    {
                        if (pdValue.GetType() == typeof(int))
                        {
                            int intValue = Convert.ToInt16(pdValue);
                            orgDatabase.Parser.PersistVars.Create(strSetting, intValue);

                        }
                        else
                        {
                            if (pdValue.GetType() == typeof(string))
                            {
                                string strValue = Convert.ToString(pdValue);
                                orgDatabase.Parser.PersistVars.Create(strSetting, strValue);
                            }
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.WritePersistVarSetting", MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

        }
        /// <summary>
        /// Returns the legal-form terms from the lt_Rechtsformen value list, defaulting to GmbH, AG
        /// and Ltd. Blank entries are dropped and the rest are joined with comma and space;
        /// GetClassifySQL splits on the same separator, and the classify info texts show the joined
        /// string.
        /// </summary>
        private string GetJurisPersonenAttributes()
        {
            string[] array = "GmbH;AG;Ltd".Split(';');
            string[] myStrin2 = ReadPersistVarSettingAsStaticValuelist("lt_Rechtsformen", array);
            string rtnMyString = "";
            foreach (string s in myStrin2)
            {
                if (s.Trim().Length > 0)
                {
                    if (rtnMyString == "") rtnMyString = s;
                    else rtnMyString = rtnMyString + ", " + s;
                }
            }
            return rtnMyString;
        }
        /// <summary>
        /// Reads a persist variable that holds a string array; when it is missing, the default
        /// array is returned. Errors return null after the message.
        /// </summary>
        private string[] ReadPersistVarSettingAsStaticValuelist(string psSetting, string[] pvDefault = null)
        {
            string strSetting = psSetting;
            string[] rtnString = null;
            try
            {
                if (strSetting.Length > _maxStringLength) strSetting = strSetting.Substring(0, _maxStringLength);
                if (orgDatabase.Parser.PersistVars.IsItem(strSetting))
                {
                    rtnString = (string[])orgDatabase.Parser.PersistVars[strSetting].Value;
                }
                else
                {
                    if (pvDefault.Length >= 0) WritePersistVarSetting(strSetting, pvDefault);
                    rtnString = pvDefault;
                }
                return rtnString;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Exception MainViewModel.ReadPersistVarSettingAsStaticValuelist", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return null;
            }

        }
        #endregion

        #region Notify Property Changes
        /// <summary>
        /// Every notifying property of this class raises its event through this method.
        /// </summary>
        protected internal void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
        }

        private void RaisePropertyChanged(string property)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }
        #endregion

        #region Persisted Variables
        /// <summary>
        /// The month settings and the command timeout notify on every assignment, even with an
        /// unchanged value; the bool and string settings below notify only on a change.
        /// </summary>
        public int PersisVarPrivacyDeleteAddressActiMonths
        {
            get
            {
                return _persisVarPrivacyDeleteAddressActiMonths;
            }
            set
            {
                _persisVarPrivacyDeleteAddressActiMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteAddressActiMonths");
            }
        }
        public int PersisVarPrivacyDeleteAddressInvoMonths
        {
            get
            {
                return _persisVarPrivacyDeleteAddressInvoMonths;
            }
            set
            {
                _persisVarPrivacyDeleteAddressInvoMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteAddressInvoMonths");
            }
        }
        public int PersisVarPrivacyDeleteAddressPrjIMonths
        {
            get
            {
                return _persisVarPrivacyDeleteAddressPrjIMonths;
            }
            set
            {
                _persisVarPrivacyDeleteAddressPrjIMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteAddressPrjIMonths");
            }
        }
        public int PersisVarPrivacyDeleteAddressAddIMonths
        {
            get
            {
                return _persisVarPrivacyDeleteAddressAddIMonths;
            }
            set
            {
                _persisVarPrivacyDeleteAddressAddIMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteAddressAddIMonths");
            }
        }
        public int PersisVarPrivacyDeleteProcessMonths
        {
            get
            {
                return _persisVarPrivacyDeleteProcessMonths;
            }
            set
            {
                _persisVarPrivacyDeleteProcessMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteProcessMonths");
            }
        }
        public int PersisVarPrivacyDeleteActivityMonths
        {
            get
            {
                return _persisVarPrivacyDeleteActivityMonths;
            }
            set
            {
                _persisVarPrivacyDeleteActivityMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeleteActivityMonths");
            }
        }
        public int PersisVarPrivacyDeletePersonalplanungMonths
        {
            get
            {
                return _persisVarPrivacyDeletePersonalplanungMonths;
            }
            set
            {
                _persisVarPrivacyDeletePersonalplanungMonths = value;
                OnPropertyChanged("PersisVarPrivacyDeletePersonalplanungMonths");
            }
        }
        public bool PersisVarPELDEVEX_CleanCallLog
        {
            get
            {
                return _persisVarPELDEVEX_CleanCallLog;
            }
            set
            {
                if (_persisVarPELDEVEX_CleanCallLog != value)
                {
                    _persisVarPELDEVEX_CleanCallLog = value;
                    OnPropertyChanged("PersisVarPELDEVEX_CleanCallLog");
                }
            }
        }
        public string PersisVarPELDEVEX_CleanCallLogAfterDays
        {
            get
            {
                return _persisVarPELDEVEX_CleanCallLogAfterDays;
            }
            set
            {
                if (_persisVarPELDEVEX_CleanCallLogAfterDays != value)
                {
                    _persisVarPELDEVEX_CleanCallLogAfterDays = value;
                    OnPropertyChanged("PersisVarPELDEVEX_CleanCallLogAfterDays");
                }
            }
        }

        public bool TablePropAdressenPrivacyAskForCleaning
        {
            get
            {
                return _tablePropAdressenPrivacyAskForCleaning;
            }
            set
            {
                if (_tablePropAdressenPrivacyAskForCleaning != value)
                {
                    _tablePropAdressenPrivacyAskForCleaning = value;
                    OnPropertyChanged("TablePropAdressenPrivacyAskForCleaning");
                }
            }
        }
        public bool TablePropAnsprechpartnerPrivacyAskForCleaning
        {
            get
            {
                return _tablePropAnsprechpartnerPrivacyAskForCleaning;
            }
            set
            {
                if (_tablePropAnsprechpartnerPrivacyAskForCleaning != value)
                {
                    _tablePropAnsprechpartnerPrivacyAskForCleaning = value;
                    OnPropertyChanged("TablePropAnsprechpartnerPrivacyAskForCleaning");
                }
            }
        }
        public bool TablePropMitarbeiterPrivacyAskForCleaning
        {
            get
            {
                return _tablePropMitarbeiterPrivacyAskForCleaning;
            }
            set
            {
                if (_tablePropMitarbeiterPrivacyAskForCleaning != value)
                {
                    _tablePropMitarbeiterPrivacyAskForCleaning = value;
                    OnPropertyChanged("TablePropMitarbeiterPrivacyAskForCleaning");
                }
            }
        }
        public bool TablePropAdressenRegKarteDSVerfuegbarkeit
        {
            get
            {
                return _tablePropAdressenRegKarteDSVerfuegbarkeit;
            }
            set
            {
                if (_tablePropAdressenRegKarteDSVerfuegbarkeit != value)
                {
                    _tablePropAdressenRegKarteDSVerfuegbarkeit = value;
                    OnPropertyChanged("TablePropAdressenRegKarteDSVerfuegbarkeit");
                }
            }
        }
        public bool PersVarBlacklistActivated
        {
            get
            {
                return _persVarBlacklistActivated;
            }
            set
            {
                if (_persVarBlacklistActivated != value)
                {
                    _persVarBlacklistActivated = value;
                    OnPropertyChanged("PersVarBlacklistActivated");
                }
            }
        }
        /// <summary>
        /// The field is read each time a command is created, so a new value applies to the next
        /// query without reconnecting.
        /// </summary>
        public int PersisVarPrivacyCommandTimeout
        {
            get
            {
                return _persisVarPrivacyCommandTimeout;
            }
            set
            {
                _persisVarPrivacyCommandTimeout = value;
                OnPropertyChanged("PersisVarPrivacyCommandTimeout");
            }
        }
        #endregion

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Raises no PropertyChanged; the commands see the new value only through their _canExecute
        /// predicate.
        /// </summary>
        public bool CanExecute
        {
            get
            {
                return _canExecute;
            }
            set
            {
                if (_canExecute == value)
                {
                    return;
                }
                _canExecute = value;
            }
        }
        #endregion

        #region DataTables
        /// <summary>
        /// Total of the current long-running operation. Each run sets it at the start and it
        /// notifies on every assignment.
        /// </summary>
        public int CountToDo
        {
            get => _countToDo;
            set
            {
                _countToDo = value;
                OnPropertyChanged("CountToDo");
            }
        }
        /// <summary>
        /// Items finished so far. The loops move it forward per item or per batch, and a successful
        /// run sets it to CountToDo at the end.
        /// </summary>
        public int CountToBeDone
        {
            get => _countToBeDone;
            set
            {
                _countToBeDone = value;
                OnPropertyChanged("CountToBeDone");
            }
        }
        /// <summary>
        /// Assigned only by DataGridFill, one table per tab; each assignment raises PropertyChanged
        /// under the property's name.
        /// </summary>
        public DataTable CandidateDelete
        {
            get => _candidateDelete;
            set
            {
                _candidateDelete = value;
                OnPropertyChanged("CandidateDelete");
            }
        }
        public DataTable CandidateExternal
        {
            get => _candidateExternal;
            set
            {
                _candidateExternal = value;
                OnPropertyChanged("CandidateExternal");
            }
        }
        public DataTable CandidateClean
        {
            get => _candidateClean;
            set
            {
                _candidateClean = value;
                OnPropertyChanged("CandidateClean");
            }
        }
        public DataTable CandidateBlacklist
        {
            get => _candidateBlacklist;
            set
            {
                _candidateBlacklist = value;
                OnPropertyChanged("CandidateBlacklist");
            }
        }
        public DataTable CandidateClassify
        {
            get => _candidateClassify;
            set
            {
                _candidateClassify = value;
                OnPropertyChanged("CandidateClassify");
            }
        }
        #endregion
    }
}
