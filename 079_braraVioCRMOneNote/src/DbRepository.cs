/*
 * Builds OneNote pages from CRM database records: a record card summarising the current address
 * (address, phone and e-mail, address attributes, contacts with their attributes, processes with
 * their activities) or an activity page for the current record of the active table. The public
 * entry points show an options dialog, and that dialog's Proceed event triggers reading the data
 * into the string fields (_onTitle, _onAddress, …) before a page is created or overwritten via the
 * OneNote interop API. Data flows from bulk GetValues reads into model objects, then into text
 * that is formatted into XML templates from the resources. When the user must first choose a
 * section, page creation is deferred through the _waitForNewOneNoteSection, _createOneNotePage and
 * _createMultiplePages flags and resumed in onActions_SectionSelected. The created page ID is
 * written back into the address record, and activity page links go into the active record's
 * document fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Interop;
using dbs = braraVio.Interop.DbServer;
using data = braraVio.Interop.Data;
using model = braraVio.CRM.Model;
using braraVio.CRM.Model;
using braraVio.CRM.OneNote.Resources.Localization;
using braraVio.CRM.OneNote.Properties;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Holds all state for one record-card or activity run: its own checked-out database session,
    /// the OneNote application object, the chosen options and the page fragments built between the
    /// dialog and page creation.
    /// </summary>
    class DbRepository
    {
        #region enums

        /// <summary>
        /// Row indices into the two-dimensional array returned by the attribute GetValues call; the
        /// values from 0 up must match the order in which GetAttributeFieldArray and
        /// GetContactAttributeFieldArray add the fields.
        /// </summary>
        private enum AttributeFieldPosition
        {
            /// <summary>
            /// The record OID is read from row -2, next to the requested fields at 0 upward,
            /// because GetValues is called with orgDbGvFieldOids.
            /// </summary>
            Oid = -2,
            Wert = 0,
            Merkmal = 1,
            /// <summary>
            /// Only filled for contact attributes, whose field array adds AnsprechpartnerId as the
            /// third field.
            /// </summary>
            ParentId = 2
        }

        /// <summary>
        /// Row indices for contact values; each value from 0 to 10 must equal the position of the
        /// matching field in GetContactFieldArray, otherwise casts in ReadContactValues read the
        /// wrong column or fail.
        /// </summary>
        private enum ContactFieldPosition
        {
            Oid = -2,
            Id = 0,
            FrauHerr = 1,
            Titel = 2,
            Vorname = 3,
            Name = 4,
            Abteilung = 5,
            Funktion = 6,
            Telefon = 7,
            Email = 8,
            Ausgeschieden = 9,
            Memo = 10
        }

        /// <summary>
        /// Row indices for process values, matching the two fields added in GetProcessFieldArray.
        /// </summary>
        private enum ProcessFieldPosition
        {
            Oid = -2,
            Id = 0,
            Betreff = 1
        }

        /// <summary>
        /// Row indices for activity values, matching the eight fields added in
        /// GetActivityFieldArray; Datum must hold a DateTime and Eingang a bool, because
        /// ReadActivities unboxes them directly.
        /// </summary>
        private enum ActivityFieldPosition
        {
            Oid = -2,
            Datum = 0,
            Eingang = 1,
            Typ = 2,
            Betreff = 3,
            Absender = 4,
            Empfaenger = 5,
            Memo = 6,
            VorgangId = 7,
        }

        #endregion

        #region private variables

        /// <summary>
        /// Separate checked-out session opened in the constructor; every table access in this class
        /// goes through it, not through the caller's database.
        /// </summary>
        private dbs.Database _db;
        private data.Application _data;
        private dbs.Table _addressTable;
        /// <summary>
        /// The table that was active in the caller's application, looked up again inside this
        /// session; activity pages take their title and memo from it and store their link back into
        /// it.
        /// </summary>
        private dbs.Table _currentTable;
        private Microsoft.Office.Interop.OneNote.Application _onApp;
        /// <summary>
        /// Office version string inserted as the first placeholder of each page XML template; empty
        /// means OneNote is not supported and the constructor stops early.
        /// </summary>
        private string _officeVersion;

        /// <summary>
        /// Page fragments filled by GetRecords (record card) or GetActivitySettins (activity page)
        /// and read later by CreateOneNotePage or CreateActivityPage, so the fill must run first.
        /// </summary>
        private string _onTitle;
        private string _onContent;
        private string _onAddress;
        private string _onAddressTelEmail;
        private string _onAddressAttributes;
        private string _onContactsXml;
        private string _onActivitiesXml;

        private RecordCardOptions _rcOptions;
        private ActivityOptions _aOptions;

        /// <summary>
        /// Processes of the current address loaded when the options dialog opens; the dialog marks
        /// the selected ones, and GetRecords reuses this list unless marked addresses are
        /// processed.
        /// </summary>
        private List<model.Process> _processList;

        /// <summary>
        /// Set at the end of GetRecords; CreateOneNotePage refuses to build a page while it is
        /// still false.
        /// </summary>
        private bool _initializedPageRecords;
        /// <summary>
        /// True while a section picker is open; page creation calls return early and leave a
        /// pending flag so that onActions_SectionSelected can resume the work.
        /// </summary>
        private bool _waitForNewOneNoteSection;
        private bool _createOneNotePage;
        private bool _createMultiplePages;

        /// <summary>
        /// Decides whether the page ID can be stored in and read from the address table; when
        /// false, AddressRecordCardID always yields null and existing cards are never offered.
        /// </summary>
        private readonly bool _addressTableHasOneNoteIdField;
        /// <summary>
        /// Set by the actions dialog when the user chooses to update the existing card, so
        /// CreateOneNotePage clears and refills that page instead of creating a new one.
        /// </summary>
        private bool _updateCurrentRecordCard;
        /// <summary>
        /// Set when the user opens the existing card or cancels the actions dialog; AddRecordCard
        /// then returns without showing the options dialog.
        /// </summary>
        private bool _exit;

        private RecordCardOptionsWindow _rcoWindow;
        private RecordCardActionsWindow _rcaWindow;
        private ActivityOptionsWindow _aoWindow;

        /// <summary>
        /// Page ID read from the address record by CheckCurrentRecordCard; it is both the
        /// navigation target and the page reused for updates.
        /// </summary>
        private string _addressRecordCardID;

        #endregion

        #region constructor

        /// <summary>
        /// Opens OneNote and a checked-out session of the caller's database; any failure is shown
        /// in an error window and leaves the remaining fields unset.
        /// </summary>
        public DbRepository(data.Application orgData)
        {
            try
            {
                _onApp = new Microsoft.Office.Interop.OneNote.Application();
                _officeVersion = OneNoteTools.GetOfficeVersionForOneNoteXml();

                // Wenn OneNote nicht unterstützt wird, dann brauchen wir gar nichts weiter machen
                if (string.IsNullOrEmpty(_officeVersion))
                {
                    ErrorWindow.ShowErrorWindow(
                        caption: Strings.AppTitle, 
                        message: Strings.Err_OfficeNotSupported, 
                        moreInfo: "", 
                        owner: _rcoWindow, 
                        messageType: ErrorWindow.MessageTypeEnum.Error);
                    // Returning here leaves _data, _db and the tables null, so later public calls
                    // fail inside their own try blocks and report the error there.
                    return;
                }

                _data = orgData;
                // A new session is used, so the active table must be looked up again by name
                // instead of reusing the caller's table object.
                _db = (dbs.Database)_data.Database.NewSession(dbs.OrgDbNewSessionEnum.orgDbNewSessionCheckedOut);
                _addressTable = _db.Tables["Adressen"];

                // da der Datenraum durch OneNote in diesem Session verwendet wird, muss ich der Karteikarte-Tabelle in diesem Raum herausfinden
                _currentTable = _db.Tables[_data.ActiveTable.Name];

                // überprüfen, ob das Feld "OneNoteKarteikarteID" in Adressendatenbank bereits existiert. wenn ja, wird zum Feld 'true' gesetzt
                _addressTableHasOneNoteIdField = _addressTable.Fields.IsItem("OneNoteKarteikarteID");
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, _rcoWindow);
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Entry point of the record-card button: checks for an existing card when the ID field
        /// exists, then prepares the options and shows the options dialog modally; the remaining
        /// work runs from the dialog's events.
        /// </summary>
        public void AddRecordCard()
        {
            try
            {
                if (_addressTableHasOneNoteIdField)
                {
                    // wenn bereits einer Karteikarte in der gerade geöffneten Adresse vorhanden ist, dann fragen was der Nutzer
                    // machen will, bzw. ob er auf die bestehende Kartei gehen oder sie updaten will
                    CheckCurrentRecordCard();
                }

                // wenn Benutzer das Karteikarte-Button klickt und später keine neue kreiert sondern die bestehende selektiert (nur bei OneNote definiert)
                // dann direkt rausgehen
                if (_exit)
                {
                    return;
                }

                // ansonsten neue Karteikarte erzeugen.
                InitializeRecordCardOptions();
                // ShowDialog blocks here; creating pages happens in rcoWindow_Proceed while the
                // dialog is open.
                LoadRecordCardOptionsWindow();
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, _rcoWindow);
            }
        }

        /// <summary>
        /// Entry point for activity pages: prepares default options and shows the activity dialog,
        /// whose Proceed event builds and writes the page.
        /// </summary>
        public void AddActivity()
        {
            try
            {
                InitializeActivityOptions();
                LoadActivityOptionsWindow();
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, _aoWindow);
            }
        }

        #endregion

        #region event handlers

        /// <summary>
        /// Called when the user picks a section in the picker opened by either dialog; it clears
        /// the waiting flag and resumes whichever creation was deferred for that window type.
        /// </summary>
        void onActions_SectionSelected(object sender, EventArgs e)
        {
            _waitForNewOneNoteSection = false;

            var sectionSelection = (OneNoteActions) sender;

            if (sectionSelection.WindowType == OneNoteActions.WindowTypeEnum.RecordCard)
            {
                _rcOptions.CurrentOneNoteSection = sectionSelection.SelectedItem;
                // Only one of the two pending flags is set for a record card: CreateNote sets
                // _createOneNotePage, CreateMultiplePages sets _createMultiplePages.
                if (_createOneNotePage)
                {
                    _createOneNotePage = false;
                    CreateOneNotePage(true, _updateCurrentRecordCard); // hier soll es definitiv unterschieden, on neu Page anlgelegt, oder nur Page-Content ersetzt wird
                }
                else if (_createMultiplePages)
                {
                    // The _createMultiplePages flag is not cleared here, but the call proceeds
                    // because _waitForNewOneNoteSection was reset above.
                    CreateMultiplePages();
                }
            }
            else if (sectionSelection.WindowType == OneNoteActions.WindowTypeEnum.Activity)
            {
                _aOptions.CurrentOneNoteSection = sectionSelection.SelectedItem;
                // Activity pages have no pending flag: CreateActivityPage returned early while
                // waiting, so it is simply called again with the chosen section.
                CreateActivityPage(_aOptions.NewPage);
            }
        }

        /// <summary>
        /// Runs when the record-card dialog confirms: if the remembered section no longer exists
        /// (or is in the recycle bin), a picker is opened first, which makes the following creation
        /// calls defer until a section is chosen.
        /// </summary>
        void rcoWindow_Proceed(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(_rcOptions.CurrentOneNoteSection) && !SectionExists(_rcOptions.CurrentOneNoteSection))
            {
                rcoWindow_GetOneNoteSection(this, EventArgs.Empty);
            }
            
            // The state text is set on the options object before the possibly long page creation
            // starts.
            _rcOptions.State = Strings.Info_PleaseWait;

            if (_rcOptions.MarkedAddresses)
            {
                CreateMultiplePages();
            }
            else
            {
                // A single card uses the address currently positioned in the address table of this
                // session.
                GetRecords(_addressTable._RecordOid);
                CreateNote();
            }

            // The dialog is hidden rather than closed, which ends ShowDialog in the calling entry
            // point.
            _rcoWindow.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Opens the OneNote section picker owned by the record-card dialog and marks creation as
        /// deferred until its SectionSelected event fires.
        /// </summary>
        void rcoWindow_GetOneNoteSection(object sender, EventArgs e)
        {
            _waitForNewOneNoteSection = true;
            OneNoteActions actions = new OneNoteActions(_onApp, new WindowInteropHelper(_rcoWindow).Handle, OneNoteActions.WindowTypeEnum.RecordCard);
            actions.SectionSelected += onActions_SectionSelected;
        }

        /// <summary>
        /// Activity counterpart of rcoWindow_Proceed; the section is only checked when a new page
        /// is wanted, because appending uses the page open in OneNote.
        /// </summary>
        void aoWindow_Proceed(object sender, EventArgs e)
        {
            if (_aOptions.NewPage && !string.IsNullOrEmpty(_aOptions.CurrentOneNoteSection) && !SectionExists(_aOptions.CurrentOneNoteSection))
            {
                aoWindow_GetOneNoteSection(this, EventArgs.Empty);
            }
            
            // Reads title and memo from the active record before the page is written.
            GetActivitySettins();
            CreateActivityPage(_aOptions.NewPage);
            _aoWindow.Visibility = Visibility.Hidden;
        }

        void aoWindow_GetOneNoteSection(object sender, EventArgs e)
        {
            _waitForNewOneNoteSection = true;
            OneNoteActions actions = new OneNoteActions(_onApp, new WindowInteropHelper(_aoWindow).Handle, OneNoteActions.WindowTypeEnum.Activity);
            actions.SectionSelected += onActions_SectionSelected;
        }

        /// <summary>
        /// Navigates to the card stored in the address and sets _exit so AddRecordCard stops before
        /// the options dialog.
        /// </summary>
        void rcaWindow_ShowCurrentRecordCard(object sender, EventArgs e)
        {
            // zeige von braraVio.x verwalte Karteikarte
            if (!string.IsNullOrEmpty(_addressRecordCardID))
            {
                _onApp.NavigateTo(_addressRecordCardID); // öffne manuell bzw. durch code verwaltete Karteikarte
                _exit = true;
            }

            _rcaWindow.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Only records the choice; the page is replaced later in CreateOneNotePage when
        /// _updateCurrentRecordCard is true.
        /// </summary>
        void rcaWindow_UpdateCurrentRecordCard(object sender, EventArgs e)
        {
            // update braraVio.x verwaltete Karteikarte
            _updateCurrentRecordCard = true;
            _rcaWindow.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Leaves _updateCurrentRecordCard false, so the normal flow creates a new page and later
        /// overwrites the stored ID with it.
        /// </summary>
        void rcaWindow_CreateNewRecordCard(object sender, EventArgs e)
        {
            _rcaWindow.Visibility = Visibility.Hidden;
        }

        void rcaWindow_Cancel(object sender, EventArgs e)
        {
            _exit = true;
            _rcaWindow.Visibility = Visibility.Hidden;
        }

        #endregion
        /// <summary>
        /// Decides whether the user is asked what to do with an existing card: returns silently
        /// when the address holds no ID, when OneNote returns no content for it or when reading the
        /// page throws; only a readable page leads to the modal actions dialog.
        /// </summary>
        private void CheckCurrentRecordCard()
        {
            _addressRecordCardID = AddressRecordCardID;

            // wenn keine KarteikartenID in der Adresse vorhanden ist, dann überprüfe weiter...
            if (string.IsNullOrEmpty(_addressRecordCardID))
            {
                return;
            }

            // ... ob eine Karteikarte für diesen Adresse überhaupt vorhanden ist...
            try
            {
                string xmlResult;
                // Used as an existence check: a page ID from the database whose page was deleted
                // makes this call throw or return nothing.
                _onApp.GetPageContent(_addressRecordCardID, out xmlResult);

                // ... wenn nicht, dann neue Karteikarte erzeugen.
                if (string.IsNullOrEmpty(xmlResult))
                {
                    return;
                }
            }
            catch (Exception)
            {
                // wenn Karteikarte in der Notizbucheintrag in der OrgDB gefunden wird, aber die Karteikarte irgendwie
                // gelöscht wird, dann würde die OneNote-API einen Exception produzieren. also neu Karteikarte anlegen.
                return;
            }

            // ... falls ja, dann Form aufstellen, die die Möglichkeiten bietet
            _rcaWindow = new RecordCardActionsWindow();
            _rcaWindow.ShowCurrentRecordCard += rcaWindow_ShowCurrentRecordCard;
            _rcaWindow.UpdateCurrentRecordCard += rcaWindow_UpdateCurrentRecordCard;
            _rcaWindow.CreateNewRecordCard += rcaWindow_CreateNewRecordCard;
            _rcaWindow.Cancel += rcaWindow_Cancel;

            // Modal; one of the four handlers above sets the flags that AddRecordCard and
            // CreateOneNotePage read afterwards.
            _rcaWindow.ShowDialog();
        }

        /// <summary>
        /// Creates fresh record-card options with defaults: last used section from the settings,
        /// the postal address from a database formula, contacts and activities and memos shown,
        /// hyperlinks on, and the process list and activity types of the current address.
        /// </summary>
        private void InitializeRecordCardOptions()
        {
            _rcOptions = new RecordCardOptions();
            _rcOptions.CurrentOneNoteSection = Settings.Default.OneNoteSection;

            // get current address of satellite table
            _rcOptions.CurrentAddress = _db.Parser.CreateRequest("PostAnschrift()", dbs.OrgDbCreateRequestEnum.orgDbCrFormula).Evaluate().ToString();

            // contact options
            _rcOptions.ShowContacts = true;

            // activity options
            _rcOptions.ShowActivities = true;
            _processList = GetProcessList();                // get all processes of selected address
            _rcOptions.ProcessList = _processList;
            _rcOptions.ActivityTypes = GetActivityTypes();  // get all activity types

            // The date filter starts at the current time; it is only applied when
            // FilterActivitiesByDate is set in the dialog.
            _rcOptions.ActivitiesSince = DateTime.Now;
            _rcOptions.ShowActivityMemos = true;

            // extra option
            _rcOptions.CreateHyperlinks = true;
        }

        /// <summary>
        /// Event handlers are attached before ShowDialog because the dialog raises them while it is
        /// modal.
        /// </summary>
        private void LoadRecordCardOptionsWindow()
        {
            _rcoWindow = new RecordCardOptionsWindow(_rcOptions);
            _rcoWindow.GetOneNoteSection += rcoWindow_GetOneNoteSection;
            _rcoWindow.Proceed += rcoWindow_Proceed;

            _rcoWindow.ShowDialog();
        }

        /// <summary>
        /// Activity options default to the last used activity section and to creating a new page.
        /// </summary>
        private void InitializeActivityOptions()
        {
            _aOptions = new ActivityOptions();
            _aOptions.CurrentOneNoteSection = Settings.Default.OneNoteActivitySection;
            _aOptions.NewPage = true;
        }

        private void LoadActivityOptionsWindow()
        {
            _aoWindow = new ActivityOptionsWindow(_aOptions);
            _aoWindow.GetOneNoteSection += aoWindow_GetOneNoteSection;
            _aoWindow.Proceed += aoWindow_Proceed;

            _aoWindow.ShowDialog();
            // Runs only after ShowDialog has returned.
            _aoWindow.Activate();
        }

        /// <summary>
        /// Writes the single card now, or, while the section picker is open, sets
        /// _createOneNotePage so onActions_SectionSelected creates it after the choice.
        /// </summary>
        private void CreateNote()
        {
            if (_waitForNewOneNoteSection)
            {
                _createOneNotePage = true;
                return;
            }

            // Navigation is requested so the user lands on the new or updated card.
            CreateOneNotePage(true, _updateCurrentRecordCard); // hier soll es definitiv unterschieden, on neu Page anlgelegt, oder nur Page-Content ersetzt wird
        }

        /// <summary>
        /// Creates one new card per marked address, or defers like CreateNote while a section is
        /// being chosen.
        /// </summary>
        private void CreateMultiplePages()
        {
            if (_waitForNewOneNoteSection)
            {
                _createMultiplePages = true;
                return;
            }

            // erzeuge Karteikarte nur für markierten Datensätze
            _addressTable.ShowMarked = true;
            _addressTable.ShowNotMarked = false;
            _addressTable.GoTop();
            while (!_addressTable.Eof)
            {
                // GetRecords reads the record the table is positioned on, so it must run before
                // Skip moves on.
                GetRecords(_addressTable._RecordOid);
                // Each card is written into a new page without navigation; AddressRecordCardID in
                // CreateOneNotePage stores the page ID in the record the table is currently on.
                CreateOneNotePage(false, false); // die Page wird immer neu angelegt und die genutzte Variable updateCurrentPage nicht verwendet. 
                _addressTable.Skip();
            }

            // zeige auch nicht markierte Datensätze wieder
            _addressTable.ShowNotMarked = true;
        }

        /// <summary>
        /// Checks the section ID against the notebook hierarchy XML by text: the XML is split at
        /// each section element, and a section counts as existing if a chunk contains the ID and
        /// lacks the recycle-bin attribute.
        /// </summary>
        private bool SectionExists(string sectionID)
        {
            string result;
            _onApp.GetHierarchy(string.Empty, Microsoft.Office.Interop.OneNote.HierarchyScope.hsSections, out result);
            const string recycleBin = "isInRecycleBin=\"true\"";
            // The first chunk is the text before the first section element; the ID is matched as a
            // substring anywhere in a chunk.
            foreach (var s in Regex.Split(result, "<one:Section"))
            {
                if (s.Contains(sectionID) && !s.Contains(recycleBin))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Writes a record card from the fields filled by GetRecords: reuses and clears the stored
        /// page when updating, otherwise creates a page in the chosen section, fills the template,
        /// stores the page ID in the address and optionally navigates to it; errors are shown in an
        /// error window.
        /// </summary>
        private void CreateOneNotePage(bool navigateToNewPage = false, bool updateCurrentPage = false)
        {
            try
            {
                if (String.IsNullOrEmpty(_rcOptions.CurrentOneNoteSection))
                {
                    MessageBox.Show(Strings.Err_SectionNotSelected, Strings.AppTitle, MessageBoxButton.OK,
                        MessageBoxImage.Warning);
                    return;
                }

                if (!_initializedPageRecords)
                {
                    ErrorWindow.ShowErrorWindow(Strings.Label_FollowingError, Strings.Err_NotInitialized, "", _rcoWindow, ErrorWindow.MessageTypeEnum.Error);
                    return;
                }

                string pageId;
                // Updating also requires a known page ID; without one a new page is created even
                // when update was chosen.
                if (updateCurrentPage && !String.IsNullOrEmpty(_addressRecordCardID))
                {
                    //*******************
                    //Page aktualiseren
                    //*******************
                    pageId = _addressRecordCardID;
                    // Removes the old outlines so the template below does not stack a second copy
                    // of the content on the page.
                    ClearPage(pageId);
                }
                else
                {
                    //*******************
                    //Page erstellen
                    //*******************
                    _onApp.CreateNewPage(_rcOptions.CurrentOneNoteSection, out pageId);
                }

                // The page template takes eleven placeholders: {0} Office version, {1} page ID,
                // {2} title, then address, phone and e-mail, attribute caption, attributes,
                // contacts caption, contacts XML, activities caption and activities XML.
                var pageCreationXMLRoot = Properties.Resources.OneNoteXmlPage;
                var emptyXmlString = Properties.Resources.EmptyXmlPart;

                // The license is checked after the page exists, so without a license the page
                // keeps only the title and the warning in place of the address, and its ID is not
                // saved in the address.
                if (!HasLicense())
                {
                    _onApp.UpdatePageContent(string.Format(pageCreationXMLRoot, _officeVersion, pageId, _onTitle, Strings.Warn_LicenseNotSupported + Strings.Warn_FeatureCodeRequired, "", "", "", "", emptyXmlString, "", emptyXmlString));
                    return;
                }

                _onApp.UpdatePageContent(string.Format(pageCreationXMLRoot, _officeVersion, pageId, _onTitle, _onAddress, _onAddressTelEmail,
                    Strings.Card_AddressAttributes, _onAddressAttributes, Strings.CheckBox_Contacts, _onContactsXml, Strings.Card_Activities, _onActivitiesXml));

                // Neue CopyID (als Karteikarte ID) im Adresse speichern
                AddressRecordCardID = pageId;

                // destination of naviagation
                if (navigateToNewPage)
                {
                    _onApp.NavigateTo(pageId);
                }
            }
            catch (Exception ex)
            {
                ErrorWindow.ShowErrorWindow(ex, _rcoWindow);
            }
        }

        /// <summary>
        /// Writes an activity page: a new page in the chosen section from the empty-page template,
        /// or appended text on the page active in OneNote; then navigates there and stores the page
        /// link in the active record.
        /// </summary>
        private void CreateActivityPage(bool newPage)
        {
            // Returns while a section picker is open; onActions_SectionSelected calls this method
            // again once a section is chosen.
            if (_waitForNewOneNoteSection)
            {
                return;
            }

            if (newPage && string.IsNullOrEmpty(_aOptions.CurrentOneNoteSection))
            {
                MessageBox.Show(Strings.Err_SectionNotSelected, Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            string pageId;
            if (newPage)
            {
                // create new page
                _onApp.CreateNewPage(_aOptions.CurrentOneNoteSection, out pageId);

                var newPageCreationXMLRoot = Properties.Resources.OneNoteEmptyXmlPage;
                _onApp.UpdatePageContent(string.Format(newPageCreationXMLRoot, _officeVersion, pageId, _onTitle, _onContent));
            }
            else
            {
                pageId = GetCurrentOnPageId();
                if (string.IsNullOrEmpty(pageId))
                {
                    return;
                }

                var pageUpdateXMLRoot = Properties.Resources.OneNoteUpdateXmlPage;
                // The update template takes three placeholders, so title and content are joined
                // with a line break into one text.
                _onApp.UpdatePageContent(string.Format(pageUpdateXMLRoot, _officeVersion, pageId, _onTitle + Environment.NewLine + _onContent));
            }

            // destination of naviagation
            _onApp.NavigateTo(pageId);
            // The link is only stored after a page ID was obtained; the early returns above store
            // nothing.
            SavePageHyperlinkInDB(pageId);
        }

        /// <summary>
        /// Puts a OneNote link to the page into the first empty document field among Dokument,
        /// Dokument2 and Dokument3 of the active record; when all three are filled or missing,
        /// nothing is written.
        /// </summary>
        private void SavePageHyperlinkInDB(string pageId)
        {
            bool updateDB = false;
            string link;
            _onApp.GetHyperlinkToObject(pageId, "", out link);

            if (_currentTable.Fields.IsItem("Dokument") && _currentTable.Fields["Dokument"].Document == null)
            {
                _currentTable.Fields["Dokument"].Value = _db.Documents.CreateLink(link);
                updateDB = true;
            }
            else if (_currentTable.Fields.IsItem("Dokument2") && _currentTable.Fields["Dokument2"].Document == null)
            {
                _currentTable.Fields["Dokument2"].Value = _db.Documents.CreateLink(link);
                updateDB = true;
            }
            else if (_currentTable.Fields.IsItem("Dokument3") && _currentTable.Fields["Dokument3"].Document == null)
            {
                _currentTable.Fields["Dokument3"].Value = _db.Documents.CreateLink(link);
                updateDB = true;
            }

            // Write and Refresh run only if a field changed, which also makes the caller's view
            // show the new link.
            if (updateDB)
            {
                _currentTable.Write();
                _data.Refresh();
            }
        }

        /// <summary>
        /// Returns the page ID of the active OneNote window, or null when OneNote has no window
        /// (after a warning) or none is active (silently).
        /// </summary>
        private string GetCurrentOnPageId()
        {
            if (_onApp.Windows.Count == 0)
            {
                MessageBox.Show("Bitte starten Sie OneNote und versuchen nochmal.", "OneNote ist nicht gestartet", MessageBoxButton.OK, MessageBoxImage.Warning);
                return null;
            }

            foreach (Microsoft.Office.Interop.OneNote.Window window in _onApp.Windows)
            {
                if (window.Active)
                {
                    return window.CurrentPageId;
                }
            }

            return null;
        }

        /// <summary>
        /// Deletes every Outline element on the page, found by parsing the current page XML with
        /// the namespace of its root; the title is not an Outline and stays. Any error is ignored,
        /// and the template is then written over what remains.
        /// </summary>
        private void ClearPage(string pageId)
        {
            try
            {
                #region delete contact outlines

                // 1. get content first
                string content;
                _onApp.GetPageContent(pageId, out content);

                // 2. parse it
                var pageWithContact = XDocument.Parse(content);
                XNamespace one = pageWithContact.Root.Name.Namespace;

                // 3. find all nodes of Outline elements
                foreach (var outline in pageWithContact.Descendants(one + "Outline"))
                {
                    // 4. get id of Outline element
                    var objectId = (string)outline.Attribute("objectID");
                    _onApp.DeletePageContent(pageId, objectId);
                }

                #endregion
            }
            catch
            {
            }
        }

        #region datenbankbezogene Methoden

        /// <summary>
        /// Fills all record-card fragments from the current address record of this session and sets
        /// _initializedPageRecords; the options in _rcOptions decide hyperlinks, contacts and
        /// activities.
        /// </summary>
        private void GetRecords(string addressOid)
        {

            // retrieve address name
            _onTitle = _addressTable.Fields["Name"].Value.ToString();

            // retrieve address
            var address = _db.Parser.CreateRequest("PostAnschrift()", dbs.OrgDbCreateRequestEnum.orgDbCrFormula).Evaluate().ToString();

            // format hyperlink
            if (_rcOptions.CreateHyperlinks)
            {
                // The link points at the address record by table name and OID and shows the postal
                // address as its text.
                var adresslink = new model.Hyperlink(_addressTable.Name, _addressTable.RecordOid, address);
                _onAddress = adresslink.GetBraraVioUrl();
            }
            else
            {
                _onAddress = address;
            }

            // retrieve tel and email info
            _onAddressTelEmail = GetAddressTelEmail();

            // retrieve all attributes for current address
            _onAddressAttributes = GetAddressAttributes();

            // retrieve contacts for current address
            if (_rcOptions.ShowContacts)
            {
                _onContactsXml = GetContacts();
            }
            else
            {
                // When contacts are switched off, the slot still receives a valid XML part holding
                // an italic notice, so the template stays well formed.
                _onContactsXml = string.Format(Properties.Resources.ActivityXmlPart, "<i>" + Strings.Card_ContactOutputOff + "</i>");
            }

            // retrieve processes and activities for current address
            if (_rcOptions.ShowActivities)
            {
                // For marked addresses the process list is read again for each address, because
                // _processList was loaded for the address shown when the dialog opened.
                if (_rcOptions.MarkedAddresses)
                {
                    // Wenn markierte Einträge. dann müssen ALLE Vorgänge geholt werden
                    _onActivitiesXml = ReadProcessValues(GetProcessList());
                }
                else
                {
                    _onActivitiesXml = ReadProcessValues(_processList);
                }
            }
            else
            {
                _onActivitiesXml = string.Format(Properties.Resources.ActivityXmlPart, "<i>" + Strings.Card_ActivitiesOutputOff + "</i>");
            }

            _initializedPageRecords = true;
        }

        /// <summary>
        /// Prepares the activity page title as a hyperlink to the active record, labelled by its
        /// Betreff field or by a fixed text; _onContent is only set when a Memo field exists,
        /// otherwise it keeps its previous value.
        /// </summary>
        private void GetActivitySettins()
        {
            // read current activity data
            if (_currentTable.Fields.IsItem("Betreff"))
            {
                var hLink = new model.Hyperlink(_currentTable.Name, _currentTable.RecordOid, _currentTable.Fields["Betreff"].Value?.ToString());
                _onTitle = hLink.GetBraraVioUrl();
            }
            else
                _onTitle = new model.Hyperlink(_currentTable.Name, _currentTable.RecordOid, "Neue OneNote- braraVio-Seite").GetBraraVioUrl();

            if (_currentTable.Fields.IsItem("Memo"))
                _onContent = _currentTable.Fields["Memo"].Value?.ToString();
        }

        // prüft, ob die Datenbank die Lizenz für die OneNote-Integration hat.
        private bool HasLicense()
        {
            string serverVersion = _db.ServerVersion;
            string targetVersionString = "7.0";

            // System.Version throws on a version string it cannot parse; the caller's catch shows
            // that error.
            var server = new System.Version(serverVersion);
            var target = new System.Version(targetVersionString);

            // OneNote-Integration als Lizenzoption in den Server-Codes eingetragen
            if (_db.get_LicenseHasFeature("OSONT"))
                return true;

            // ab der Zielversion des Servers ist keine Lizenzoption nötig
            if (server.CompareTo(target) >= 0)
                return true;

            // Datenbank im Masterdatenmodus
            if (_db.LicenseType == dbs.OrgDbLicenseEnum.orgDbLicMasterDat)
                return true;

            return false;
        }

        #endregion

        #region method for account table

        /// <summary>
        /// Builds the plain-text block with phones, fax, e-mail, an optional URL and the address
        /// memo; tab counts differ per label to line up the values in OneNote.
        /// </summary>
        private string GetAddressTelEmail()
        {
            string onUrl = string.Empty;
            // The URL line is only added when the URL field holds a document that is a URL; its
            // link name is then used as the address.
            if (_addressTable.Fields["URL"].Document != null && _addressTable.Fields["URL"].Document.IsUrl)
            {
                onUrl = _addressTable.Fields["URL"].Document.LinkName;
                if (_rcOptions.CreateHyperlinks)
                {
                    onUrl = Hyperlink.GetUrl(onUrl);
                }
            }

            // Value.ToString() requires a non-null field value; the same holds for the phone, fax
            // and memo fields below.
            string onEmail = _addressTable.Fields["Email"].Value.ToString();
            if (_rcOptions.CreateHyperlinks)
            {
                onEmail = Hyperlink.GetEmail(onEmail);
            }

            StringBuilder sb = new StringBuilder();
            sb.Append("Telefon 1").Append("\t").AppendLine(_addressTable.Fields["Telefon1"].Value.ToString());
            sb.Append("Telefon 2").Append("\t").AppendLine(_addressTable.Fields["Telefon2"].Value.ToString());
            sb.Append("Telefax").Append("\t\t").AppendLine(_addressTable.Fields["Telefax"].Value.ToString());
            sb.Append("E-Mail").Append("\t\t").AppendLine(onEmail);
            if (!string.IsNullOrEmpty(onUrl))
            {
                sb.Append("URL").Append("\t\t").AppendLine(onUrl);
            }

            // The memo follows after one empty line and only when it is not empty.
            string onMemo = _addressTable.Fields["Memo"].Value.ToString();
            if (!string.IsNullOrEmpty(onMemo))
            {
                sb.AppendLine();
                sb.AppendLine(onMemo);
            }

            return sb.ToString();
        }

        #endregion

        #region methods for attribute table

        /// <summary>
        /// Reads all rows of Adressmerkmale visible in this session and formats them as attribute
        /// lines; returns an empty string when there are none.
        /// </summary>
        private string GetAddressAttributes()
        {
            try
            {
                // get attribut table
                var attributeTable = _db.Tables["Adressmerkmale"];

                // get all necessary attribute fields
                var fieldArr = GetAttributeFieldArray(attributeTable);

                // get all attribute values
                Array fields = fieldArr;
                // Columns of the returned array are records and rows are fields; GetUpperBound(1)
                // of -1 means no record was returned.
                var fieldValues = attributeTable.GetValues(ref fields, -1, dbs.OrgDbGetValuesEnum.orgDbGvFieldOids) as object[,];
                if (fieldValues.GetUpperBound(1) > -1)
                {
                    // read all attribute values
                    return ReadAttributeValues(fieldValues, attributeTable.Name);
                }

                // empty string if no attribute found
                return string.Empty;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Appends the field to the request list; the list order defines the row index at which
        /// GetValues returns each field.
        /// </summary>
        private void AddRequestToList(List<object> requests, object request, int expectedPosition)
        {
            requests.Add(request);
        }

        /// <summary>
        /// Order must match AttributeFieldPosition: Wert at 0 and Merkmal at 1.
        /// </summary>
        private object[] GetAttributeFieldArray(dbs.Table tbl)
        {
            var fieldList = new List<object>();
            AddRequestToList(fieldList, tbl.Fields["Wert"], 0);
            AddRequestToList(fieldList, tbl.Fields["Merkmal"], 1);
            return fieldList.ToArray();
        }

        /// <summary>
        /// Writes one line per attribute as "Merkmal, Wert", indented with two tabs; with
        /// hyperlinks on, the value links to the attribute record via its OID.
        /// </summary>
        private string ReadAttributeValues(object[,] attributeValuesArray, string tableName)
        {
            // create braraVio URL if necessary
            StringBuilder sb = new StringBuilder();
            for (int j = 0; j <= attributeValuesArray.GetUpperBound(1); j++)
            {
                string attributeOid = (string)attributeValuesArray[(int)AttributeFieldPosition.Oid, j];
                string attributeValue = (string)attributeValuesArray[(int)AttributeFieldPosition.Wert, j];
                string attributeAttributeName = (string)attributeValuesArray[(int)AttributeFieldPosition.Merkmal, j];
                if (_rcOptions.CreateHyperlinks)
                {
                    model.Hyperlink contactlink = new model.Hyperlink(tableName, attributeOid, attributeValue);
                    attributeValue = contactlink.GetBraraVioUrl();
                }

                sb.Append("\t\t").Append(attributeAttributeName).Append(", ").AppendLine(attributeValue);
            }

            return sb.ToString();
        }

        #endregion

        #region methods for contact table

        /// <summary>
        /// Reads all contact rows of Ansprechpartner in this session and returns their XML parts,
        /// or the empty XML part when there are none or all are filtered out.
        /// </summary>
        private string GetContacts()
        {
            try
            {
                // get contacts table
                var contactsTable = _db.Tables["Ansprechpartner"];

                // get all necessary contacts fields
                var fieldArr = GetContactFieldArray(contactsTable);

                // get all contacts values
                Array fields = fieldArr;
                var fieldValues = contactsTable.GetValues(ref fields, -1, dbs.OrgDbGetValuesEnum.orgDbGvFieldOids) as object[,];
                if (fieldValues.GetUpperBound(1) > -1)
                {
                    return ReadContactValues(fieldValues, contactsTable.Name);
                }

                // special xml tag if no contact found
                return Properties.Resources.EmptyXmlPart;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Order must match ContactFieldPosition from ID at 0 to Memo at 10.
        /// </summary>
        private object[] GetContactFieldArray(dbs.Table tbl)
        {
            var fieldList = new List<object>();
            AddRequestToList(fieldList, tbl.Fields["ID"], 0);
            AddRequestToList(fieldList, tbl.Fields["Frauherr"], 1);
            AddRequestToList(fieldList, tbl.Fields["Titel"], 2);
            AddRequestToList(fieldList, tbl.Fields["Vorname"], 3);
            AddRequestToList(fieldList, tbl.Fields["Name"], 4);
            AddRequestToList(fieldList, tbl.Fields["Abteilung"], 5);
            AddRequestToList(fieldList, tbl.Fields["Funktion"], 6);
            AddRequestToList(fieldList, tbl.Fields["Telefon"], 7);
            AddRequestToList(fieldList, tbl.Fields["Email"], 8);
            AddRequestToList(fieldList, tbl.Fields["Ausgeschieden"], 9);
            AddRequestToList(fieldList, tbl.Fields["Memo"], 10);
            return fieldList.ToArray();
        }

        /// <summary>
        /// Builds one contact XML part per shown contact: first an Or filter of all contact IDs
        /// loads every contact attribute in a single query, then each contact's lines and its
        /// attributes are formatted.
        /// </summary>
        private string ReadContactValues(object[,] contactValuesArray, string tableName)
        {
            string xmlActivityPart = string.Empty;
            string filterContactId = string.Empty;
            for (int i = 0; i <= contactValuesArray.GetUpperBound(1); i++)
            {
                string contactId = (string)contactValuesArray[(int)ContactFieldPosition.Id, i];
                // Example: IDs "A1" and "A2" give AnsprechpartnerMerkmale->AnsprechpartnerId =
                // "A1" Or AnsprechpartnerMerkmale->AnsprechpartnerId = "A2".
                if (i > 0)
                {
                    filterContactId += " Or ";
                }

                filterContactId += "AnsprechpartnerMerkmale->AnsprechpartnerId = \"" + contactId + "\"";
            }

            // all contact attributes if necessary
            List<model.Attribute> allContactAttributeList = GetAllContactsAttributes(filterContactId);

            for (int j = 0; j <= contactValuesArray.GetUpperBound(1); j++)
            {
                var contactXmlRoot = Properties.Resources.ContactXmlPart;
                StringBuilder sbContactContent = new StringBuilder();

                string contactOid = (string)contactValuesArray[(int)ContactFieldPosition.Oid, j];
                string contactId = (string)contactValuesArray[(int)ContactFieldPosition.Id, j];
                string contactFrauHerr = (string)contactValuesArray[(int)ContactFieldPosition.FrauHerr, j];
                string contactTitel = (string)contactValuesArray[(int)ContactFieldPosition.Titel, j];
                string contactVorname = (string)contactValuesArray[(int)ContactFieldPosition.Vorname, j];
                string contactName = (string)contactValuesArray[(int)ContactFieldPosition.Name, j];
                string contactAbteilung = (string)contactValuesArray[(int)ContactFieldPosition.Abteilung, j];
                string contactFunktion = (string)contactValuesArray[(int)ContactFieldPosition.Funktion, j];
                string contactTelefon = (string)contactValuesArray[(int)ContactFieldPosition.Telefon, j];
                string contactEmail = (string)contactValuesArray[(int)ContactFieldPosition.Email, j];
                // Unboxed directly, so the Ausgeschieden field must return a bool for every
                // contact.
                bool contactAusgeschieden = (bool)contactValuesArray[(int)ContactFieldPosition.Ausgeschieden, j];
                string contactMemo = (string)contactValuesArray[(int)ContactFieldPosition.Memo, j];

                // Retired contacts are only written when ShowRetiredContacts is set.
                if (!contactAusgeschieden || (contactAusgeschieden && _rcOptions.ShowRetiredContacts))
                {
                    // The salutation is always followed by a space, even when it is empty.
                    sbContactContent.Append(contactFrauHerr).Append(" ");
                    if (!string.IsNullOrEmpty(contactTitel))
                    {
                        sbContactContent.Append(contactTitel).Append(" ");
                    }

                    string contactFullName = contactVorname + " " + contactName;
                    if (_rcOptions.CreateHyperlinks)
                    {
                        // format hyperlink
                        model.Hyperlink contactlink = new model.Hyperlink(tableName, contactOid, contactFullName);
                        contactFullName = contactlink.GetBraraVioUrl();
                        // The e-mail is turned into a link together with the name; without
                        // hyperlinks it stays plain text.
                        contactEmail = Hyperlink.GetEmail(contactEmail);
                    }

                    sbContactContent.AppendLine(contactFullName);

                    // instead of address table, work area
                    if (!string.IsNullOrEmpty(contactAbteilung) || !string.IsNullOrEmpty(contactFunktion))
                    {
                        sbContactContent.Append("\t").Append(contactFunktion);
                        if (!string.IsNullOrEmpty(contactAbteilung) && !string.IsNullOrEmpty(contactFunktion))
                        {
                            sbContactContent.Append(", ");
                        }

                        sbContactContent.AppendLine(contactAbteilung);
                    }

                    if (!string.IsNullOrEmpty(contactTelefon))
                    {
                        sbContactContent.Append("\tTelefon: ").AppendLine(contactTelefon);
                    }

                    if (!string.IsNullOrEmpty(contactEmail))
                    {
                        sbContactContent.Append("\tE-Mail: ").AppendLine(contactEmail);
                    }

                    if (!string.IsNullOrEmpty(contactMemo))
                    {
                        sbContactContent.Append("\tMemo: ").AppendLine(contactMemo);
                    }

                    // add attributes for contact
                    string contactAttributes = GetAttributeValues(allContactAttributeList, contactId);
                    if (!string.IsNullOrEmpty(contactAttributes))
                    {
                        sbContactContent.AppendLine();
                        sbContactContent.AppendLine("\t<b><i>Ansprechpartnermerkmale:</i></b>");
                        sbContactContent.AppendLine(contactAttributes);
                    }

                    // Each contact is wrapped in its own contact template and separated by a line
                    // break.
                    xmlActivityPart += Environment.NewLine + string.Format(contactXmlRoot, sbContactContent.ToString());
                }
            }

            if (!string.IsNullOrEmpty(xmlActivityPart))
                return xmlActivityPart;

            return Properties.Resources.EmptyXmlPart;
        }

        /// <summary>
        /// Order must match AttributeFieldPosition, with the owning contact ID at ParentId (2).
        /// </summary>
        private object[] GetContactAttributeFieldArray(dbs.Table tbl)
        {
            var fieldList = new List<object>();
            AddRequestToList(fieldList, tbl.Fields["Wert"], 0);
            AddRequestToList(fieldList, tbl.Fields["Merkmal"], 1);
            AddRequestToList(fieldList, tbl.Fields["AnsprechpartnerId"], 2);
            return fieldList.ToArray();
        }

        /// <summary>
        /// Loads the contact attributes matching the given formula filter in one GetValues call and
        /// turns them into model objects; returns an empty list when nothing matches.
        /// </summary>
        private List<model.Attribute> GetAllContactsAttributes(string filterContactId)
        {
            try
            {
                // get table with contact attributes
                var attributeTable = _db.Tables["AnsprechpartnerMerkmale"];
                // The ID index is set before reading, which fixes the order in which matching rows
                // are returned.
                attributeTable.Indexes.SetActiveIndex("ID");

                // get all necessary attribute fields
                var fieldArr = GetContactAttributeFieldArray(attributeTable);
                // The filter string is evaluated as a database formula, so the values concatenated
                // into it must not break its quoting.
                var filter = _db.Parser.CreateRequest(filterContactId, dbs.OrgDbCreateRequestEnum.orgDbCrFormula);

                // get all attribute values
                Array fields = fieldArr;
                var fieldValues = attributeTable.GetValues(ref fields, -1, dbs.OrgDbGetValuesEnum.orgDbGvFieldOids, filter) as object[,];
                if (fieldValues.GetUpperBound(1) > -1)
                {
                    // read all attribute values
                    return ReadContactAttributes(fieldValues);
                }

                return new List<model.Attribute>();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Copies each column of the result into an Attribute holding type name, value and owning
        /// contact ID.
        /// </summary>
        private List<model.Attribute> ReadContactAttributes(object[,] attributeArray)
        {
            try
            {
                List<model.Attribute> attributes = new List<model.Attribute>();
                for (int j = 0; j <= attributeArray.GetUpperBound(1); j++)
                {
                    string attributeValue = (string)attributeArray[(int)AttributeFieldPosition.Wert, j];
                    string attributeTypeName = (string)attributeArray[(int)AttributeFieldPosition.Merkmal, j];
                    string contactId = (string)attributeArray[(int)AttributeFieldPosition.ParentId, j];
                    attributes.Add(new model.Attribute(attributeTypeName, attributeValue, contactId));
                }

                return attributes;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Selects the attributes whose ParentId equals the given ID and writes them as "Name,
        /// Wert" lines with two tabs; returns an empty string when none match.
        /// </summary>
        private string GetAttributeValues(List<model.Attribute> allAttributeList, string parentId)
        {
            var contactAttributeList = allAttributeList.Where(p => p.ParentId == parentId).ToList();
            StringBuilder sb = new StringBuilder();
            foreach (var attribute in contactAttributeList)
            {
                sb.Append("\t\t").Append(attribute.Name).Append(", ").AppendLine(attribute.Value);
            }

            return sb.ToString();
        }

        #endregion

        #region methods for process and activity tables

        /// <summary>
        /// Reads the activity type names from the persistent parser variable lt_AktivitaetenTyp;
        /// when that value is not an array, the list stays empty.
        /// </summary>
        private List<model.ActivityType> GetActivityTypes()
        {
            var activityTypes = _db.Parser.PersistVars["lt_AktivitaetenTyp"].Value as Array;
            List<model.ActivityType> result = new List<model.ActivityType>();
            if (activityTypes == null)
            {
                return result;
            }

            foreach (object activityType in activityTypes)
            {
                result.Add(new model.ActivityType(activityType.ToString()));
            }

            return result;
        }

        /// <summary>
        /// Order must match ProcessFieldPosition: ID at 0 and Betreff at 1.
        /// </summary>
        private object[] GetProcessFieldArray(dbs.Table tbl)
        {
            var fieldList = new List<object>();
            AddRequestToList(fieldList, tbl.Fields["ID"], 0);
            AddRequestToList(fieldList, tbl.Fields["Betreff"], 1);
            return fieldList.ToArray();
        }

        /// <summary>
        /// Loads all processes visible in the Vorgaenge table of this session into model objects
        /// with ID, subject and OID; the options dialog selects among them.
        /// </summary>
        private List<model.Process> GetProcessList()
        {
            try
            {
                // get process tables
                var processTable = _db.Tables["Vorgaenge"];

                // get all necessary process fields
                var fieldArr = GetProcessFieldArray(processTable);

                // get all attribute values
                Array fields = fieldArr;
                var fieldValues = processTable.GetValues(ref fields, -1, dbs.OrgDbGetValuesEnum.orgDbGvFieldOids) as object[,];

                // get all processes as result
                List<model.Process> result = new List<model.Process>();
                for (int j = 0; j <= fieldValues.GetUpperBound(1); j++)
                {
                    string oid = (string)fieldValues[(int)ProcessFieldPosition.Oid, j];
                    string id = (string)fieldValues[(int)ProcessFieldPosition.Id, j];
                    string subject = (string)fieldValues[(int)ProcessFieldPosition.Betreff, j];
                    result.Add(new Process(id, subject, oid));
                }

                return result;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Builds the activities section: a formula filter for the activities of all given
        /// processes, narrowed by selected types and a start date, one query for all matching
        /// activities, then one XML part per selected process (every process for marked addresses)
        /// with its activities.
        /// </summary>
        private string ReadProcessValues(List<model.Process> processList)
        {
            string xml = string.Empty;
            string filterProcessId = string.Empty;
            string filterActivityType = string.Empty;
            string filterActivitiesBySince = string.Empty;
            string finalFilter;
            int iProcess = 0;
            int jActivityType = 0;

            // Example: processes "V1" and "V2" give Aktivitaeten->VorgangId = "V1" Or
            // Aktivitaeten->VorgangId = "V2".
            foreach (var process in processList)
            {
                if (iProcess > 0)
                {
                    filterProcessId += " Or ";
                }

                filterProcessId += "Aktivitaeten->VorgangId = \"" + process.Id + "\"";
                iProcess++;
            }

            // Type and date filters are only built when at least one process exists; with none,
            // the final filter stays empty and no activities are queried.
            if (_rcOptions.ShowParticularActivityTypes && iProcess != 0)
            {
                foreach (var activityType in _rcOptions.ActivityTypes)
                {
                    if (activityType.IsSelected)
                    {
                        if (jActivityType > 0)
                        {
                            filterActivityType += " Or ";
                        }

                        filterActivityType += "Aktivitaeten->Typ = \"" + activityType.Name + "\"";
                        jActivityType++;
                    }
                }
            }

            if (_rcOptions.FilterActivitiesByDate && iProcess != 0)
            {
                // The date is written as a short date string and parsed by the formula with the
                // pattern dd.MM.yyyy, so both must agree.
                filterActivitiesBySince = "Aktivitaeten->Datum > StringToDate(\"" + _rcOptions.ActivitiesSince.ToShortDateString() + "\", \"dd.MM.yyyy\")";
            }

            // Each part is bracketed before combining with And, because the process and type parts
            // are Or chains. Example: (process filter) And (type filter) And (date filter) when
            // both options are active.
            if (!string.IsNullOrEmpty(filterActivityType) && !string.IsNullOrEmpty(filterActivitiesBySince))
            {
                finalFilter = "(" + filterProcessId + ") And (" + filterActivityType + ") And (" + filterActivitiesBySince + ")";
            }
            else if (!string.IsNullOrEmpty(filterActivityType))
            {
                finalFilter = "(" + filterProcessId + ") And (" + filterActivityType + ")";
            }
            else if (!string.IsNullOrEmpty(filterActivitiesBySince))
            {
                finalFilter = "(" + filterProcessId + ") And (" + filterActivitiesBySince + ")";
            }
            else
            {
                finalFilter = filterProcessId;
            }

            var allActivityList = GetAllProcessesActivities(finalFilter);
            foreach (var process in processList)
            {
                // With marked addresses, processes carry no dialog selection, so every process of
                // the address is written.
                if (process.IsSelected || _rcOptions.MarkedAddresses)
                {
                    // format hyperlink
                    string subject;
                    if (_rcOptions.CreateHyperlinks)
                    {
                        model.Hyperlink activitylink = new model.Hyperlink("Vorgaenge", process.Oid, process.Subject);
                        subject = activitylink.GetBraraVioUrl();
                    }
                    else
                    {
                        subject = process.Subject;
                    }

                    // Format activity values
                    var processXmlRoot = Properties.Resources.ActivityXmlPart;
                    StringBuilder sbMasterActivityContent = new StringBuilder();
                    // The process subject is written bold, followed by an empty line and its
                    // activities.
                    sbMasterActivityContent.AppendLine("<b>" + subject + "</b>").AppendLine();
                    var activityValues = GetActivityValues(allActivityList, process.Id);
                    if (!string.IsNullOrEmpty(activityValues))
                    {
                        sbMasterActivityContent.AppendLine(activityValues);
                    }

                    xml += Environment.NewLine + string.Format(processXmlRoot, sbMasterActivityContent.ToString());
                }
            }

            return xml;
        }

        /// <summary>
        /// Order must match ActivityFieldPosition from Datum at 0 to VorgangID at 7.
        /// </summary>
        private object[] GetActivityFieldArray(dbs.Table tbl)
        {
            var fieldList = new List<object>();
            AddRequestToList(fieldList, tbl.Fields["Datum"], 0);
            AddRequestToList(fieldList, tbl.Fields["Eingang"], 1);
            AddRequestToList(fieldList, tbl.Fields["Typ"], 2);
            AddRequestToList(fieldList, tbl.Fields["Betreff"], 3);
            AddRequestToList(fieldList, tbl.Fields["Absender"], 4);
            AddRequestToList(fieldList, tbl.Fields["Empfaenger"], 5);
            AddRequestToList(fieldList, tbl.Fields["Memo"], 6);
            AddRequestToList(fieldList, tbl.Fields["VorgangID"], 7);
            return fieldList.ToArray();
        }

        /// <summary>
        /// Loads all activities matching the formula filter in one query; an empty filter returns
        /// an empty list without touching the table.
        /// </summary>
        private List<model.Activity> GetAllProcessesActivities(string filterProcessId)
        {
            // if nothing is selected or create hyperlink (with create hyperlink no activity is selected)
            if (string.IsNullOrEmpty(filterProcessId))
            {
                return new List<model.Activity>();
            }

            try
            {
                // get table with activity
                var activityTable = _db.Tables["Aktivitaeten"];
                activityTable.Indexes.SetActiveIndex("ID");

                // get all necessary attribute fields
                var fieldArr = GetActivityFieldArray(activityTable);
                var filter = _db.Parser.CreateRequest(filterProcessId, dbs.OrgDbCreateRequestEnum.orgDbCrFormula);

                // get all attribute values
                Array fields = fieldArr;
                var fieldValues = activityTable.GetValues(ref fields, -1, dbs.OrgDbGetValuesEnum.orgDbGvFieldOids, filter) as object[,];
                if (fieldValues.GetUpperBound(1) > -1)
                {
                    // read all attribute values
                    return ReadActivities(fieldValues);
                }

                return new List<model.Activity>();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Turns each column into an Activity; Datum and Eingang are unboxed directly and must hold
        /// DateTime and bool values.
        /// </summary>
        private List<model.Activity> ReadActivities(object[,] activityArray)
        {
            try
            {
                List<model.Activity> activities = new List<model.Activity>();
                for (int j = 0; j <= activityArray.GetUpperBound(1); j++)
                {
                    string oid = (string)activityArray[(int)ActivityFieldPosition.Oid, j];
                    DateTime datum = (DateTime)activityArray[(int)ActivityFieldPosition.Datum, j];
                    bool eingang = (bool)activityArray[(int)ActivityFieldPosition.Eingang, j];
                    string typ = (string)activityArray[(int)ActivityFieldPosition.Typ, j];
                    string betreff = (string)activityArray[(int)ActivityFieldPosition.Betreff, j];
                    string absender = (string)activityArray[(int)ActivityFieldPosition.Absender, j];
                    string empfaenger = (string)activityArray[(int)ActivityFieldPosition.Empfaenger, j];
                    string memo = (string)activityArray[(int)ActivityFieldPosition.Memo, j];
                    string activityProcessId = (string)activityArray[(int)ActivityFieldPosition.VorgangId, j];
                    activities.Add(new Activity(betreff, datum, eingang, typ, absender, empfaenger, memo, activityProcessId, oid));
                }

                return activities;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Writes the activities of one process: a bold date, a direction arrow, type and subject,
        /// a line with sender and recipient, and the memo when memos are shown.
        /// </summary>
        private string GetActivityValues(List<model.Activity> allActivityList, string parentId)
        {
            // get all activities for one process id
            var processActivityList = allActivityList.Where(p => p.ProcessId == parentId).ToList();
            StringBuilder sb = new StringBuilder();

            foreach (var activity in processActivityList)
            {
                // format hyperlink
                string subject;
                if (_rcOptions.CreateHyperlinks)
                {
                    model.Hyperlink hyperlink = new model.Hyperlink("Aktivitaeten", activity.Oid, activity.Subject);
                    subject = hyperlink.GetBraraVioUrl();
                }
                else
                {
                    subject = activity.Subject;
                }

                string incomingIndicator;
                // Incoming activities show a right arrow (&#8594;) and outgoing ones a left arrow
                // (&#8592;), written as XML character references inside the page markup.
                if (activity.Incoming)
                {
                    incomingIndicator = " &#8594; ";
                }
                else
                {
                    incomingIndicator = " &#8592; ";
                }

                // The date uses DateTime.ToString(), so its format follows the current culture.
                sb.Append("<b>" + activity.Date.ToString() + "</b>").Append(incomingIndicator).Append(activity.Typ + ": ").AppendLine(subject);
                sb.Append("\t\tBeteiligte ").Append(activity.Sender).Append(", ").AppendLine(activity.Recipient).AppendLine();

                if (_rcOptions.ShowActivityMemos && !string.IsNullOrEmpty(activity.Memo))
                {
                    sb.AppendLine(activity.Memo).AppendLine();
                }
            }

            return sb.ToString();
        }

        #endregion

        /// <summary>
        /// Reads and writes the OneNote page ID in the current address record through the
        /// OneNoteKarteikarteID field; without that field the getter returns null and the setter
        /// does nothing.
        /// </summary>
        private string AddressRecordCardID
        {
            get
            {
                try
                {
                    // A null field value makes ToString throw, which the catch turns into null,
                    // the same as having no ID.
                    return _addressTableHasOneNoteIdField ? _addressTable.Fields["OneNoteKarteikarteID"].Value.ToString() : null;
                }
                catch
                {
                    // nur um sicherheitshalber alle Exception abzufangen.
                    return null;
                }
            }

            set
            {
                try
                {
                    if (_addressTableHasOneNoteIdField)
                    {
                        // speichere Karteikarte-Guid in die Datenbank
                        _addressTable.Fields["OneNoteKarteikarteID"].Value = value;
                        // Write and Refresh store the ID at once and update the caller's view; any
                        // error is ignored, so the page exists even if the ID could not be stored.
                        _addressTable.Write();
                        _data.Refresh();
                    }
                }
                catch
                {
                    // nur um sicherheitshalber alle Exception abzufangen.
                }
            }
        }
    }
}
