/*
 * Sends one HTML mail, built from a template, to each chosen recipient in the address table
 * (Adressen) or the contact table (Ansprechpartner). For each mail it can also record an activity,
 * a follow-up appointment and a stored copy of the mail. The constructor opens a second database
 * session, fills the combo boxes and caches the address names. The Loaded handler restores the
 * user's saved control values from an XML private property. The run handler validates the
 * settings, collects the recipients and sends the mails one at a time on the UI thread, appending
 * each result to a protocol file. The shared field _sendStatus connects the send loop, the Closing
 * handler and the enabling of controls.
 */
using log4net;
using Microsoft.Win32;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using System.Xml;

namespace braraVio.Components.HTMLEMails.GUI
{
    using GlobalConst = braraVio.Components.HTMLEMails.Setting.GlobalConst;
    using Table = braraVio.Interop.DbServer.Table;
    /// <summary>
    /// Interaction logic for SerialMailDialog.xaml
    /// </summary>
    public partial class SerialMailDialog : Window, INotifyPropertyChanged
    {
        #region Members

        /// <summary>
        /// Key of the parser persistent variable whose value, cast to a string array, fills both
        /// event subject combo boxes; without it both lists stay empty.
        /// </summary>
        private static readonly string _PersistVars_lt_Standardvorgang = @"lt_Standardvorgang";
        /// <summary>
        /// Name of the current user's private property that holds the XML written by
        /// CreateSettingDomObject and read back by ReadConfigAsPrivateProperty.
        /// </summary>
        private static readonly string _PrivatePropertyNameConfig = @"OSFM_SerialLetterConfig";
        /// <summary>
        /// Private property with the number of days added to the current time when no usable
        /// reminder date is stored; it is created with the default below when missing.
        /// </summary>
        private static readonly string _OSFM_RemindOffsetInDays = "OSFM_RemindOffsetInDays";
        private static readonly int _OSFM_RemindOffsetInDaysDefaultValue = 7;
        /// <summary>
        /// Extension used by BuildTemplateFilenames to list template files in the template folder,
        /// matched as "*.osm".
        /// </summary>
        private static readonly string _TemplateFileExtension = @"osm";
        /// <summary>
        /// Table and field names from which every parser expression in the dialog is built by
        /// interpolation, for example "Adressen-&gt;ID" or "Vorgaenge-&gt;Betreff".
        /// </summary>
        private static readonly string _tblNameAdressen = @"Adressen";
        private static readonly string _tblNameVorgaenge = @"Vorgaenge";
        private static readonly string _tblNameAktivitaeten = @"Aktivitaeten";
        private static readonly string _tblNameAnsprechpartner = @"Ansprechpartner";
        private static readonly string _fldNameID = @"ID";
        private static readonly string _fldNameName = @"Name";
        private static readonly string _fldNameAdressID = @"AdressID";
        private static readonly string _fldNameBetreff = @"Betreff";
        private static readonly string _fldNameVorgangID = @"VorgangID";
        private static readonly string _fldNameTyp = @"Typ";
        private static readonly string _fldNameDatum = @"Datum";
        private static readonly string _fldNameVerantwortlich = @"Verantwortlich";
        private static readonly string _fldNameEmpfaenger = @"Empfaenger";
        private static readonly string _fldNameDone = @"Erledigt";
        private static readonly string _fldNamePfad = @"Pfad";
        private static readonly string _fldNameDokument = @"Dokument";
        private static readonly string _fldNameSperrvermerk = @"Sperrvermerk";
        /// <summary>
        /// Table properties that decide where documents go: when SaveDocumentInDatabase reads as
        /// false, files are stored under the path from the expression property (…Prq) or, failing
        /// that, the plain path property.
        /// </summary>
        private static readonly string _SaveDocumentInDatabase = @"SaveDocumentInDatabase";
        private static readonly string _OrgDataLinkedDocDefaultPath = @"OrgDataLinkedDocDefaultPath";
        private static readonly string _OrgDataLinkedDocDefaultPathPrq = @"OrgDataLinkedDocDefaultPathPrq";
        private static readonly string _progressForegroundStandardColor = @"#FF06B025";  // lettuce green
        /// <summary>
        /// The protocol file lives at "&lt;database
        /// folder&gt;\Logs\OSFM\OSFM_SerienMailProtokoll.txt" and each run appends to it.
        /// </summary>
        private static readonly string _protokollFolderName = @"OSFM";
        private static readonly string _protokollFileName = @"OSFM_SerienMailProtokoll.txt";
        private static readonly string _cancelWarnMsg = @"Wollen Sie wirklich abbrechen?";
        /// <summary>
        /// Warning texts that IsValidSetting joins, separated by blank lines, into one message.
        /// </summary>
        private static readonly string _warnTextSubject = "Sie haben keinen Betreff eingegeben." + Environment.NewLine +
                                                          "Sie möchten einen Verweis anlegen. Dazu geben Sie bitte einen Betreff ein.";
        private static readonly string _warnTextSubject2 = "Sie haben keinen Betreff eingegeben." + Environment.NewLine +
                                                           "Sie möchten eine Wiedervorlage anlegen. Dazu geben Sie bitte einen Betreff ein.";
        private static readonly string _warnTextReminder = "Datum der Wiedervorlage falsch." + Environment.NewLine +
                                                           "Das Datum der Wiedervorlage darf nicht in der Vergangenheit liegen. Bitte geben Sie ein Datum in der Zukunft an.";
        /// <summary>
        /// Format strings for the path check: the first takes the table name as {0}; the second
        /// takes the path as {0} and the table name as {1}.
        /// </summary>
        private static readonly string _warnTextExternvalPathEmpty = "Kein Pfad für externe Dateien als Tabelle-Eigenschaft in '{0}' definiert!";
        private static readonly string _warnTextExternvalPathNotExists = "Ungültiges Pfad '{0}' für externe Dateien als Tabelle-Eigenschaft in '{1}' definiert!";

        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Second session used during the send loop for record navigation and for inserting
        /// processes and activities. It falls back to _orgDB when NewSession returns null and is
        /// closed after a run only when it is a distinct object.
        /// </summary>
        private readonly Database _orgDBNewSession;
        
        private readonly Database _orgDB;
        private readonly Template _template;
        private readonly Mailer _mailer;
        /// <summary>
        /// Controller on the original session, used only by the preview; the send loop creates its
        /// own controller on the second session.
        /// </summary>
        private readonly MailController _mailController;

        /// <summary>
        /// Recipient list, rebuilt by GetReceiverEMails at the start of each run and read by
        /// OutputEmailAddresses and the protocol helpers.
        /// </summary>
        private List<EMailAddress> _receiverEMailAddresses = new();

        /// <summary>
        /// Lazy before a run, Busy while sending, Cancel after the user confirms closing during
        /// Busy, and Done after a finished or failed run. Only Done lets the window close without
        /// asking.
        /// </summary>
        private SendStatus _sendStatus = SendStatus.Lazy;
        /// <summary>
        /// Bound counters: CountToDo is the recipient total, CountToBeDone the number of mails
        /// attempted so far.
        /// </summary>
        private int _countToDo = 0;
        private int _countToBeDone = 0;

        /// <summary>
        /// Active users except DEVELOPMENT. Both responsible combo boxes use this list as
        /// ItemsSource, so a selection is made by index through FindIndex; an index of -1 clears
        /// the selection.
        /// </summary>
        private List<UserNameFullname> _UserItems = new List<UserNameFullname>();

        /// <summary>
        /// Controls whose values are saved as settings. SetConfigControls fills the list from the
        /// visual tree when the window has loaded.
        /// </summary>
        private readonly List<Control> _SettingControls = new List<Control>();

        /// <summary>
        /// True until the saved settings have been applied. While true, the radio button handlers
        /// return at once, so restoring checked states cannot clear options that are still to be
        /// restored.
        /// </summary>
        private bool _IsSetControlValuesBySetting = true;

        /// <summary>
        /// Address IDs with a non-empty Sperrvermerk, excluded from recipients unless locked
        /// records are to be included. The marked address IDs below filter contacts by their
        /// address.
        /// </summary>
        private List<string> _LockecAddressIDs = new List<string>();
        private List<string> _MarkedcAddressIDs = new List<string>();
        private readonly Account _mailAccount = new Account();
        
        /// <summary>
        /// Start table, field and record OID captured in the constructor; after a run,
        /// BackToStartPoint uses the OID to return the original session to the start record.
        /// </summary>
        private readonly  string _startTableName = string.Empty;
        private readonly  string _startFieldName = String.Empty;
        private readonly  string _startRecordOid = String.Empty;

        /// <summary>
        /// ID of the start record, read at run time and written into AusgangsDokumentID of
        /// activities that link back to it.
        /// </summary>
        private string _docID = String.Empty;

        /// <summary>
        /// Map from address ID to name, loaded once in the constructor and used for recipient
        /// entries and protocol lines; unknown IDs give an empty name.
        /// </summary>
        private Dictionary<string, string> _AddressNames = new Dictionary<string, string>();

        /// <summary>
        /// Set by the run handler before the first protocol line; AppendLineInTextFile writes to
        /// whatever path it holds.
        /// </summary>
        private string _reportFilePath = String.Empty; 

        /// <summary>
        /// Brushes bound to the warning labels: black normally, red after IsValidSetting finds a
        /// problem, black again once the input is corrected.
        /// </summary>
        private Brush _warnColorEventSubject = Brushes.Black;
        private Brush _warnColorEventSubject2 = Brushes.Black;
        private Brush _warnColorReminder = Brushes.Black;

        /// <summary>
        /// Getter and setter reach the field directly, so assigning the property raises no change
        /// notification.
        /// </summary>
        public List<EMailAddress> ReceiverEMailAddresses
        {
            get => _receiverEMailAddresses;
            set => _receiverEMailAddresses = value;
        }


        #endregion
        #region Constructor


        public SerialMailDialog(Database orgDB, Template template, Account mailAccount, string activeTable, string activeField)
        {
            // Setup order matters: the window is built before the second session is opened, the
            // combo boxes are filled in InitializeWindow, and the saved settings are applied later
            // in the Loaded handler so that stored values can match existing items.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            
            InitializeComponent();
                      
            DataContext = this;
            
            // A separate session lets the send loop move record focus and insert records without
            // moving the focus of the session the user works in.
            _orgDBNewSession = orgDB.NewSession();

            if (_orgDBNewSession == null)
            {
                _orgDBNewSession = orgDB;
            }

            _orgDB = orgDB;
            _template = template;
            _mailAccount = mailAccount;
            
            _startTableName = activeTable;

            _startFieldName = activeField;
          
            // The start record OID is taken only when the active table exists; otherwise it stays
            // empty and BackToStartPoint does nothing.
            if (orgDB.Tables.IsItem(activeTable))
            {
              _startRecordOid = orgDB.Tables[activeTable].RecordOid;
            }
            
            _mailer = new Mailer();

            _mailController = new MailController(orgDB);
            
            InitializeWindow();
            
            // Makes sure the reminder offset property exists and caches the address names before
            // the first recipient list is built.
            GetInfoFromOrgDatabase();
        }

        #endregion

        #region Public Methodes

        /// <summary>
        /// Writes a header line and one "email;table;addressID" line per current recipient,
        /// overwriting the file. Values are written as they are, without quoting. With no run yet,
        /// the list is empty and only the header is written.
        /// </summary>
        public void OutputEmailAddresses(string filePath)
        {
            List<string> allLines = new List<string>();
            allLines.Add("E-Mail-Adressen;Tabellename;AdressID");
            
            for (int i = 0; i < ReceiverEMailAddresses.Count; i++)
            {
                string email = ReceiverEMailAddresses[i].Email;
                string tableName = ReceiverEMailAddresses[i].TableName;
                string addressID = ReceiverEMailAddresses[i].AddressID;

                allLines.Add(string.Format("{0};{1};{2}", email, tableName, addressID));
            }
            
            File.WriteAllLines(filePath, allLines.ToArray());
        }

        #endregion

        #region Properties

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged for the given name; with no subscriber nothing happens.
        /// </summary>
        private void OnPropertyChanged(string property)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }

        public int CountToDo
        {
            get { return _countToDo; }
            set
            {
                _countToDo = value;
                OnPropertyChanged("CountToDo");
            }
        }
        public int CountToBeDone
        {
            get { return _countToBeDone; }
            set
            {
                _countToBeDone = value;
                OnPropertyChanged("CountToBeDone");
            }
        }
        /// <summary>
        /// &amp;&amp; binds tighter than ||, so marked contacts under an address option count only
        /// while that option is enabled. Example: all addresses with marked contacts gives true;
        /// all addresses with all contacts gives false.
        /// </summary>
        public bool IsChkResetMarksEnabled 
        {
            get
            {
                if (optMarkedAdresses.IsChecked == true || optWithMarkedContacts.IsEnabled == true && optWithMarkedContacts.IsChecked == true || optMarkedContacts.IsChecked == true)
                {
                    return true;
                }
                return false;
            }
        }
        public Brush WarnColorEventSubject
        {
            get { return _warnColorEventSubject; }
            set
            {
                _warnColorEventSubject = value;
                OnPropertyChanged("WarnColorEventSubject");
            }
        }
        public Brush WarnColorEventSubject2
        {
            get { return _warnColorEventSubject2; }
            set
            {
                _warnColorEventSubject2 = value;
                OnPropertyChanged("WarnColorEventSubject2");
            }
        }
        public Brush WarnColorReminder
        {
            get { return _warnColorReminder; }
            set
            {
                _warnColorReminder = value;
                OnPropertyChanged("WarnColorReminder");
            }
        }

        #endregion

        #region Other Methodes

        /// <summary>
        /// The colour returns to black only for non-blank text, so a subject that is still blank
        /// keeps the red warning after focus leaves.
        /// </summary>
        private void CboEventSubject_LostFocus(object sender, RoutedEventArgs e)
        {
            if ((sender as ComboBox).Text.Trim().Length > 0)
            {
                _warnColorEventSubject = Brushes.Black;
                OnPropertyChanged("WarnColorEventSubject");
            }
        }
        private void CboEventSubject2_LostFocus(object sender, RoutedEventArgs e)
        {
            if ((sender as ComboBox).Text.Trim().Length > 0)
            {
                _warnColorEventSubject2 = Brushes.Black;
                OnPropertyChanged("WarnColorEventSubject2");
            }
        }
        /// <summary>
        /// Checking the option moves focus to the subject and, when no responsible user is chosen,
        /// preselects the current user; unchecking clears the subject warning colour.
        /// </summary>
        private void ChkAddActivities_Click(object sender, RoutedEventArgs e)
        {
            if (chkAddActivities.IsChecked == true)
            {
                cboEventSubject.Focus();
                if (cboEventResponsible.Text.Length == 0)
                {
                    // Set 'AktuellerAnwender' as initial value
                    cboEventResponsible.SelectedIndex = _UserItems.FindIndex(x => x.Name == _orgDB.Users.CurrentUser.Name);
                }
            }
            else
            {
                WarnColorEventSubject = Brushes.Black;
            }
        }
        /// <summary>
        /// Same as the activity option for reminders; unchecking also resets the subject and date
        /// warnings and the date picker's own colour.
        /// </summary>
        private void ChkRemindOption_Click(object sender, RoutedEventArgs e)
        {
            if (chkRemindOption.IsChecked == true)
            {
                cboEventSubject2.Focus();
                if (cboRemindResponsible.Text.Length == 0)
                {
                    // Set 'AktuellerAnwender' as initial value
                    cboRemindResponsible.SelectedIndex = _UserItems.FindIndex(x => x.Name == _orgDB.Users.CurrentUser.Name);
                }
            }
            else
            {
                WarnColorEventSubject2 = Brushes.Black;
                WarnColorReminder = Brushes.Black;
                dtpReminder.SetColor("Black");
            }
        }
        /// <summary>
        /// Closing goes through SerialMailsWindow_Closing, which asks for confirmation unless the
        /// status is Done.
        /// </summary>
        private void CmdCancel_Click(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            Close();
        }
        /// <summary>
        /// Runs the whole serial mailing synchronously on the UI thread, so progress can only show
        /// through the dispatcher calls inside the loop.
        /// </summary>
        private void CmdRun_Click(object sender, RoutedEventArgs e)
        {
            // Settings are saved before validation, so the current choices persist even when the
            // run is refused.
            SaveConfigAsPrivateProperty();
            
            if (!IsValidSetting())
            {
                return;
            }

            // Filled by the path check; false means the template or mail copy is not stored for
            // that table, while sending still goes on.
            bool canSaveFilesStart = false;
            bool canSaveFilesActivity = false;

            if (!ContinueAfterValidatingExternalDocumentSavePathes(ref canSaveFilesStart, ref canSaveFilesActivity))
            {
                return;
            }

            // Busy is set before EnableControls, so the option groups and both buttons are
            // disabled for the run.
            _sendStatus = SendStatus.Busy;

            // Bound to the second session so mails are built against the record that the loop
            // focuses there.
            MailController orgEmailController = new(_orgDBNewSession);

            string subject = string.Empty;

            Limilabs.Client.SMTP.ISendMessageResult? result = null;

            EnableControls();
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;

                // Depends on the radio button and checkbox states at the time of the click; see
                // GetReceiverEMails.
                ReceiverEMailAddresses = GetReceiverEMails();

                // The early return resets the status, so finally re-enables controls; closing the
                // dialog will still ask for confirmation.
                if (ReceiverEMailAddresses.Count == 0)
                {
                    Mouse.OverrideCursor = null;
                    _sendStatus = SendStatus.Lazy;

                    MessageBox.Show("Keine E-Mail-Adresse gefunden!", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

                // doneCount counts only mails whose send status is Success, and feeds the summary
                // and the final progress colour.
                int doneCount = 0;
                CountToBeDone = 0;
                CountToDo = ReceiverEMailAddresses.Count;
                pbrStatus.Visibility = System.Windows.Visibility.Visible;
                pbrStatus.Value = 0;

                // Invoking at Background priority on the UI thread lets higher-priority queued
                // work, such as rendering, run first, so the bar visibly updates during the
                // synchronous loop.
                pbrStatus.Dispatcher.Invoke(() => pbrStatus.Value = 0, DispatcherPriority.Background);

                // Parsed once against the original session; each mail falls back to this subject
                // when the start table has no Betreff field or the template subject is empty.
                subject = Common.ParseSubject(_template.Subject, _orgDB);

                // Set record focus to 'StartTable'
                _orgDBNewSession.Tables[_startTableName].FindOid(_orgDB.Tables[_startTableName].RecordOid);

                // The template is stored in the start field only when the start table's external
                // path check passed.
                if (canSaveFilesStart)
                {
                    orgEmailController.PutTemplateIntoDB(_template.Filename, _startTableName, _startFieldName, String.Empty, _orgDB);
                }

                // Read from the original session, whose record focus is the start record.
                _docID = _orgDB.Tables[_startTableName].Fields["ID"].Value.ToString();
                _mailer.Init(_mailAccount.Odb, _mailAccount.User);

                pbrStatus.Visibility = Visibility.Visible;
                pbrStatus.Value = 0;
                pbrStatus.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString(_progressForegroundStandardColor));       
                pbrStatus.Dispatcher.Invoke(() => pbrStatus.Value = 0, DispatcherPriority.Background);

                // Activities link to the start record only when the start table is named
                // "dokumente" (ignoring case) and activities are being recorded.
                bool linkActivityRecord = _startTableName.ToLower() == "dokumente" && chkAddActivities.IsChecked == true;

                // Report
                string reportDirectoryPath = String.Format("{0}\\Logs\\{1}", Path.GetDirectoryName(_orgDB.FileName), _protokollFolderName);
                if (!Directory.Exists(reportDirectoryPath))
                {
                    Directory.CreateDirectory(reportDirectoryPath);
                }

                // The report directory was created above if missing; the file is then created
                // empty once, so later appends always have a target.
                _reportFilePath = String.Format(@"{0}\{1}", reportDirectoryPath, _protokollFileName);

                if (!File.Exists(_reportFilePath))
                {
                    // CreateText returns an open writer, which is closed at once to leave the
                    // empty file unlocked.
                    File.CreateText(_reportFilePath).Close();
                }

                // Header line preceded by two blank lines, separating this run from earlier runs
                // in the same file.
                AppendLineInTextFile(String.Format("{0}{0}Serien-Mail-Protokoll vom {1}{0}", Environment.NewLine, DateTime.Now));

                // n counts mails attempted for entries with an address and drives the progress
                // bar.
                int n = 0;

                // Address IDs that already received a reminder, so an address and its contacts,
                // which share one ID, get only one reminder per run.
                List<string> addressIDs = new List<string>();

                foreach (EMailAddress eMailAddress in ReceiverEMailAddresses)
                {
                    // Cancel is set by the Closing handler. The loop stops before the next
                    // recipient, and all unsent recipients count as not sent in the summary,
                    // because it subtracts doneCount from the total.
                    if (_sendStatus == SendStatus.Cancel)
                    {
                        break;
                    }

                    if (_sendStatus == SendStatus.Busy)
                    {
                        try
                        {
                            Table orgTable = _orgDBNewSession.Tables[eMailAddress.TableName];
                            // Entries whose record cannot be found in the second session are
                            // skipped and get no protocol line.
                            if (orgTable.FindOid(eMailAddress.RecordOid, OrgDbNavEnum.OrgdNavRetMark))
                            {
                                if (eMailAddress.Email.Length > 0)
                                {
                                    // A fresh mailer message and a fresh template mail are made
                                    // for each recipient once the recipient's record is focused.
                                    _mailer.CreateNewMail();

                                    Mail eMail = orgEmailController.CreateMail(_template, true);
                                    orgEmailController.AttachImagesToMail(eMail, eMail.TemplatePath);

                                    // The template's own recipients are dropped; each mail goes to
                                    // exactly one address.
                                    eMail.Recipients.Clear();
                                    eMail.Recipients.Add(eMailAddress.Email);
                                    eMail.Sender = _mailAccount.EMail;
                                    // Evaluates Aktivitaeten->Betreff in the second session; this
                                    // text is what gets replaced in the mail subject.
                                    string placeHolder = _orgDBNewSession.Parser.CreateRequest($"{_tblNameAktivitaeten}->{_fldNameBetreff}").Evaluate().ToString();
                                    
                                    string fieldData = string.Empty;

                                    // Example: template subject "Angebot X", placeholder "X",
                                    // start record Betreff "Y" gives "Angebot Y". With an empty
                                    // placeholder the whole subject becomes the start record's
                                    // Betreff.
                                    if (_orgDB.Tables[_startTableName].Fields.IsItem(_fldNameBetreff) && !string.IsNullOrEmpty(eMail.Subject))
                                    {
                                        fieldData = _orgDB.Parser.CreateRequest($"{_startTableName}->{_fldNameBetreff}").Evaluate().ToString();
                                        
                                        if (string.IsNullOrEmpty(placeHolder))
                                        {
                                            eMail.Subject = fieldData;
                                        }
                                        else
                                        {
                                            eMail.Subject = eMail.Subject.Replace(placeHolder, fieldData);
                                        }                                        
                                    }
                                    else
                                    {
                                        eMail.Subject = subject;
                                    }

                                    // Stays empty when no activity is wanted or GenerateActivity
                                    // fails, which also prevents storing the mail in an activity.
                                    string activityOid = String.Empty;

                                    if (chkAddActivities.IsChecked == true)
                                    {
                                        // Without a selection in the responsible combo the
                                        // activity gets an empty responsible.
                                        activityOid = GenerateActivity(eMailAddress, 
                                        "E-Mail", 
                                        cboEventSubject.Text, 
                                        (cboEventResponsible.SelectedItem as UserNameFullname)?.Name ?? String.Empty, 
                                        eMail.Subject, 
                                        DateTime.Now, 
                                        linkActivityRecord, 
                                        true);
                                    }
                               
                                    // Attachments of the built mail are handed to the mailer one
                                    // by one by file path.
                                    foreach (Attachment attachment in eMail.Attachments)
                                    {
                                        _mailer.AddAttachment(attachment.FilePath);
                                    }

                                    // The SMTP connection is opened and closed again for every
                                    // recipient.
                                    _mailer.OpenSmtpConnection(_mailAccount);

                                    // IsSent becomes true as soon as the send call returns without
                                    // throwing, whatever the returned status;
                                    // AppendNotSetLinesInTextFile relies on this flag.
                                    eMailAddress.IsSent = false;

                                    result = _mailer.SendMailFromObject(eMail);
                                    eMailAddress.IsSent = true;

                                    _mailer.CloseSmtpConnection();

                                    // Only Success counts as sent; partial success or failure is
                                    // still logged below with its translated status.
                                    if (result.Status == Limilabs.Client.SMTP.SendMessageStatus.Success)
                                    {
                                        doneCount++;
                                        // The mail is stored in the activity's Dokument field only
                                        // when an activity was created, the option is checked, and
                                        // the activity path check allowed saving.
                                        if (activityOid.Length > 0)
                                        {
                                            if (chkSaveEmailAsDocumentInActivity.IsChecked == true)
                                            {
                                                if (canSaveFilesActivity)
                                                {
                                                    orgEmailController.PutMailIntoDb(eMail, _tblNameAktivitaeten, _fldNameDokument, activityOid);
                                                }
                                              
                                            }
                                        }
                                        
                                        // The reminder is an open "Termin" activity dated from the
                                        // picker, not linked to the start record, and is created
                                        // at most once per address ID.
                                        if (chkRemindOption.IsChecked == true)
                                        {
                                            if (!addressIDs.Contains(eMailAddress.AddressID))
                                            {
                                                GenerateActivity(
                                                    eMailAddress,
                                                    "Termin",
                                                    cboEventSubject2.Text,
                                                    (cboRemindResponsible.SelectedItem as UserNameFullname)?.Name ?? String.Empty,
                                                    eMail.Subject,
                                                    dtpReminder.SelectedDateTime,
                                                    false, false);
                                                addressIDs.Add(eMailAddress.AddressID);
                                            }
                                        }

                                        // Reset mark for Adresse or Ansprechpartner
                                        if (chkResetMarks.IsChecked == true && orgTable.Marked)
                                        {
                                            // Unmarking happens only after a successful send, so a
                                            // failed recipient stays marked for a later run.
                                            orgTable.ToggleMark();
                                        }
                                    }

                                    // The progress counter advances for every attempted mail with
                                    // an address, including those whose status is not Success; the
                                    // summary counts only mails sent with status Success.
                                    CountToBeDone = ++n;
                                    // Example: with 12 recipients, the third attempt gives 3 /
                                    // 12.0 * 100 = 25. The double cast avoids integer division,
                                    // which would show 0 until the end.
                                    pbrStatus.Value = n / (double)CountToDo * 100;

                                    pbrStatus.Dispatcher.Invoke(() => pbrStatus.Value = n / (double)CountToDo * 100, DispatcherPriority.Background);

                                    // One protocol line per attempt: time, translated status and
                                    // the recipient block.
                                    AppendLineInTextFile(BuildSendInfoLine(SendMessageStatusInGerman(result.Status), eMailAddress));
                                }
                                else
                                {
                                    // An entry without an address gets a protocol line but does
                                    // not advance the progress.
                                    AppendLineInTextFile(BuildSendInfoLine("Keine E-Mail-Adresse gefunden", eMailAddress));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // Any failure for one recipient closes the connection, logs the
                            // message in the protocol and error log, and the loop goes on with the
                            // next recipient.
                            _mailer.CloseSmtpConnection();
                            AppendLineInTextFile(BuildSendInfoLine(ex.Message, eMailAddress));
                            _logger.Error(ex);
                        }
                    }
                }

                // Summary: sent is doneCount; not sent is the total minus doneCount, which
                // includes failures, skipped entries and those left by a cancel.
                AppendLineInTextFile(String.Format("{0}Serien-Mailversand abgeschlossen {1}", Environment.NewLine, DateTime.Now));
                AppendLineInTextFile(String.Format("{0} Exemplare versendet", doneCount));
                AppendLineInTextFile(String.Format("{0} Exemplare nicht versendet", ReceiverEMailAddresses.Count - doneCount));

                pbrStatus.Value = 100;

                pbrStatus.Dispatcher.Invoke(() => pbrStatus.Value = 100, DispatcherPriority.Background);

                // The bar turns orange-red when any recipient did not succeed, otherwise it keeps
                // the standard colour.
                if (doneCount < ReceiverEMailAddresses.Count)
                {
                    pbrStatus.Foreground = System.Windows.Media.Brushes.OrangeRed;
                }
                else
                {
                    pbrStatus.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString(_progressForegroundStandardColor));
                }

                MessageBox.Show(String.Format("{0} E-Mails von {1} ausgewählten Datensätze wurden erfolgreich versendet.{2}{2}Weitere Informationen entnehmen Sie dem Sendeprotokoll.", doneCount, ReceiverEMailAddresses.Count, Environment.NewLine), 
                    GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);

                pbrStatus.Value = 0;
                pbrStatus.Visibility = Visibility.Hidden;
                Mouse.OverrideCursor = null;

                if (chkOpenLog.IsChecked == true)
                {
                    // Opens the protocol with the program the shell associates with .txt files.
                    Process.Start(new ProcessStartInfo(_reportFilePath) { UseShellExecute = true });
                }

                // The second session is closed only when it differs from the original, which must
                // stay open for the caller.
                if (_orgDBNewSession != _orgDB)
                {
                    _orgDBNewSession.Close();
                }

                // Done must be set before Close so the Closing handler does not ask for
                // confirmation.
                _sendStatus = SendStatus.Done;

                BackToStartPoint();
                
                Close();
            }
            catch (Exception ex)
            {
                // On an unexpected error, Done stops a later close from asking; the exception is
                // logged and rethrown to the caller.
                Mouse.OverrideCursor = null;
                _sendStatus = SendStatus.Done;
                _logger.Error(ex);
                throw;
            }
            finally
            {
                // Runs after success, failure and the early return alike. Toggling ShowMarked
                // reloads the marked view of both tables, and EnableControls uses the final status
                // (Lazy or Done), so the controls are enabled again.
                RefershTable(_tblNameAdressen);
                RefershTable(_tblNameAnsprechpartner);
                EnableControls();
            }
        }
        /// <summary>
        /// Unlike the run handler, this validates first and saves only valid settings.
        /// </summary>
        private void CmdSaveConfig_Click(object sender, RoutedEventArgs e)
        {
            if (!IsValidSetting())
            {
                return;
            }
            SaveConfigAsPrivateProperty();
            MessageBox.Show("Einstellungen wurden erfolgreich gespeichert!", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
        }
        /// <summary>
        /// The preview uses the original session and controller, strips links from the body, and
        /// parses recipients, CCs and BCCs from the template for display only.
        /// </summary>
        private void CmdViewer_Click(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            Mail eMail = _mailController.CreateMail(_template, false);
            eMail.BodyHtmlText = RemoveAllLinks(eMail.BodyHtmlText);
            eMail.Sender = _mailAccount.EMail;
            eMail.Subject = Common.ParseSubject(_template.Subject, _orgDB);
            List<string> recipients = Common.ParseRecipients(_template.Recipients, _orgDB);
            List<string> recipientsCC = Common.ParseCcBccLists(_template.CCs, _orgDB);
            List<string> recipientsBCC = Common.ParseCcBccLists(_template.BCCs, _orgDB);

            braraVio.Components.MailViewer.LimiMailPreview limiMailPreview = new braraVio.Components.MailViewer.LimiMailPreview();            
            // When the preview component initialised, it gets the attachment paths: internal
            // documents through SetInTemplate, others through FilePath. Otherwise the fallback
            // viewer gets absolute image paths.
            if (limiMailPreview.InitSuccessfull)
            {
                List<string> attachmentFilePathes = new List<string>();
                foreach (Attachment a in eMail.Attachments)
                {
                    if (a.IsInternalDocument)
                    {
                        attachmentFilePathes.Add(a.SetInTemplate);
                    }
                    else
                    {
                        attachmentFilePathes.Add(a.FilePath);
                    }
                }
                _mailController.AttachImagesToMail(eMail, eMail.TemplatePath);

                Limilabs.Mail.IMail imail = _mailer.ConvertToLimiMail(eMail);
                limiMailPreview.SetMail(imail, recipients, recipientsCC, recipientsBCC, attachmentFilePathes);
                limiMailPreview.ShowDialog();
            }
            else
            {
                eMail.Recipients = recipients;
                eMail.CCs = recipientsCC;
                eMail.BCCs = recipientsBCC;

                eMail.BodyHtmlText = ConvertRelativePathesToAbsolute(eMail.BodyHtmlText);

                AlternativeTemplateViewer atv = new AlternativeTemplateViewer(eMail);
                atv.ShowDialog();
            }

            limiMailPreview = null;
        }
        /// <summary>
        /// Like the subject handlers, the warning clears only for a date in the future; a past date
        /// keeps the red colour.
        /// </summary>
        private void DtpReminder_LostFocus(object sender, RoutedEventArgs e)
        {
            if ((sender as DateTimePicker).SelectedDateTime > DateTime.Now)
            {
                _warnColorReminder = Brushes.Black;
                OnPropertyChanged("WarnColorReminder");
                dtpReminder.SetColor("Black");
            }
        }
        /// <summary>
        /// Each option handler only routes to the group-box logic for its own group.
        /// </summary>
        private void OptMarkedContacts_Checked(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            GroupBoxContactsClicked();
        }
        private void OptAllAdresses_Checked(object sender, RoutedEventArgs e)
        {
            GroupBoxAddressesClicked();
        }
        private void OptMarkedAdresses_Checked(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            GroupBoxAddressesClicked();
        }
        private void OptWithAllContacts_Checked(object sender, RoutedEventArgs e)
        {
            GroupBoxAddressesClicked();
        }
        private void OptWithMarkedContacts_Checked(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            GroupBoxAddressesClicked();
        }
        private void OptWithoutContacts_Checked(object sender, RoutedEventArgs e)
        {
            GroupBoxAddressesClicked();
        }
        private void OptAllContacts_Checked(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            GroupBoxContactsClicked();
        }
        /// <summary>
        /// Done on Loaded because SetConfigControls walks the visual tree, which is not built in
        /// the constructor. The flag is cleared only after restoring, then the group logic runs
        /// once with the restored options.
        /// </summary>
        private void SerialMailsWindow_Loaded(object sender, RoutedEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            WindowState = WindowState.Normal;
            Activate();

            SetConfigControls();
            SetControlValuesBySetting();

            _IsSetControlValuesBySetting = false;

            GroupBoxAddressesClicked();
            GroupBoxContactsClicked();
        }
        /// <summary>
        /// Done closes without asking. Otherwise "No" cancels the close, and "Yes" during Busy sets
        /// Cancel for the send loop. Window position and size are saved even when the close is
        /// cancelled.
        /// </summary>
        private void SerialMailsWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            if (_sendStatus == SendStatus.Done)
            {
                return;
            }

            var result = MessageBox.Show(_cancelWarnMsg, GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question);
            
            if (result == MessageBoxResult.No)
            {
                e.Cancel = true;
            }
            else if (_sendStatus == SendStatus.Busy)
            {
                _sendStatus = SendStatus.Cancel;
            }

            SaveWindowLocationAndSize();
        }
        /// <summary>
        /// Returns null when the property does not exist, and an empty document when its value is
        /// empty. A missing dtpReminder element is added with now plus the offset, formatted
        /// "dd.MM.yyyy HH:mm".
        /// </summary>
        private XmlDocument? ReadConfigAsPrivateProperty()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            // Read config as private property
            if (_orgDB.Users.CurrentUser.PrivateProperties.IsItem(_PrivatePropertyNameConfig))
            {
                XmlDocument domObject = new XmlDocument();
                var privatePropertyValue = _orgDB.Users.CurrentUser.PrivateProperties[_PrivatePropertyNameConfig].Value;
                
                if (!string.IsNullOrEmpty(privatePropertyValue as string))
                {
                    domObject.LoadXml(privatePropertyValue as string);

                    // The element goes under the first Settings element and the text under the
                    // root's last child; with Settings as the root, as CreateSettingDomObject
                    // writes it, both refer to the new element.
                    if (domObject != null && domObject.GetElementsByTagName("dtpReminder").Count == 0)
                    {
                        XmlElement newElement = domObject.CreateElement("dtpReminder");
                        XmlText text1 = domObject.CreateTextNode(DateTime.Now.AddDays(ReadRemindOffsetInDays()).ToString("dd.MM.yyyy HH:mm"));
                        domObject.GetElementsByTagName("Settings")[0].AppendChild(newElement);
                        domObject.DocumentElement.LastChild.AppendChild(text1);
                    }
                }

                return domObject;
            }
            return null;
        }
        /// <summary>
        /// Updates the existing property or creates it; the stored value is the document's
        /// InnerXml.
        /// </summary>
        private void WriteConfigAsPrivateProperty(XmlDocument domObject)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            // Write config as private property  
            if (_orgDB.Users.CurrentUser.PrivateProperties.IsItem(_PrivatePropertyNameConfig))
            {
                _orgDB.Users.CurrentUser.PrivateProperties[_PrivatePropertyNameConfig].Value = domObject.InnerXml;
            }
            else
            {
                _orgDB.Users.CurrentUser.PrivateProperties.Create(_PrivatePropertyNameConfig, domObject.InnerXml);
            }
        }

        #endregion

        #region Private Methodes

        /// <summary>
        /// Fills the user list before the combo boxes, because FillComboxUsers binds to that list
        /// instance.
        /// </summary>
        private void InitializeWindow()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            // Title combines the configured prefix and join text with a fixed German caption.
            Title = $"{GlobalConst.TitlePrefix}{GlobalConst.TitleJoin}Einstellungsübersicht Serien-Mailing";

            // Combo boxes
            BuildUserNameAndFullnames();
            FillItemsInComboBoxes();

            // Template
            lblTemplateFilePath.Content = _template.DisplayName;
            // The label shows the template's display name, and its tooltip shows the full file
            // name.
            lblTemplateFilePath.ToolTip = _template.Filename;

            cmdRun.IsEnabled = true;

            SetWindowLocationAndSize();
        }

        /// <summary>
        /// Address options and contact options sit in two group boxes but act as one choice.
        /// Choosing an address option re-enables the "with contacts" sub-options and clears both
        /// contact radios.
        /// </summary>
        private void GroupBoxAddressesClicked()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            if (_IsSetControlValuesBySetting)
            {
                return;
            }

            if (optAllAdresses.IsChecked == true || optMarkedAdresses.IsChecked == true)
            {
                optWithAllContacts.IsEnabled = true;
                optWithMarkedContacts.IsEnabled = true;
                optWithoutContacts.IsEnabled = true;

                // Turn off
                optAllContacts.IsChecked = false;
                optMarkedContacts.IsChecked = false;
            }
            chkResetMarks.IsEnabled = IsEnabledChkResetMarks();
        }
        /// <summary>
        /// Refreshes only the reset-marks checkbox; the contact radio states are left unchanged.
        /// </summary>
        private void GroupBoxAddressesContactsClicked()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            chkResetMarks.IsEnabled = IsEnabledChkResetMarks();
        }
        /// <summary>
        /// The mirror of GroupBoxAddressesClicked: a contact option disables the address
        /// sub-options and clears both address radios.
        /// </summary>
        private void GroupBoxContactsClicked()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            if (_IsSetControlValuesBySetting)
            {
                return;
            }

            if (optAllContacts.IsChecked == true || optMarkedContacts.IsChecked == true)
            {
                // Disable the contact options of the addresses
                optWithAllContacts.IsEnabled = false;
                optWithMarkedContacts.IsEnabled = false;
                optWithoutContacts.IsEnabled = false;

                // Turn off
                optAllAdresses.IsChecked = false;
                optMarkedAdresses.IsChecked = false;
            }
            chkResetMarks.IsEnabled = IsEnabledChkResetMarks();
        }

        /// <summary>
        /// Both subject combo boxes get the same list, and both responsible combo boxes share the
        /// same user list.
        /// </summary>
        private void FillItemsInComboBoxes()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Event topic process
            if (_orgDB.Parser.PersistVars.IsItem(_PersistVars_lt_Standardvorgang))
            {
                // The persistent variable's value is expected to be a string array; the cast is
                // not checked.
                FillComboxFromDB(cboEventSubject, (string[])_orgDB.Parser.PersistVars[_PersistVars_lt_Standardvorgang].Value);
                FillComboxFromDB(cboEventSubject2, (string[])_orgDB.Parser.PersistVars[_PersistVars_lt_Standardvorgang].Value);
            }
            else
            {
                FillComboxFromDB(cboEventSubject, null);
                FillComboxFromDB(cboEventSubject2, null);
            }
            // Event responsible users
            FillComboxUsers(cboEventResponsible);
            FillComboxUsers(cboRemindResponsible);
        }

        /// <summary>
        /// Each child of Settings is matched to a control by its element name through FindName and
        /// applied according to the control's runtime type. Responsible combo boxes store a user
        /// name and are selected by index; other combo boxes set Text.
        /// </summary>
        private void SetControlValuesBySetting()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            XmlDocument? domObject = ReadConfigAsPrivateProperty();

            if (domObject != null && domObject.GetElementsByTagName("Settings").Count > 0)
            {
                foreach (object node in domObject.GetElementsByTagName("Settings")[0].ChildNodes)
                {
                    // The element name is the control's Name as written by CreateSettingDomObject,
                    // so renaming a control in XAML loses its saved value.
                    string childName = (node as XmlElement).Name;

                    object? control = FindName(childName);

                    if (control != null || childName == "DateTimePicker")
                    {
                        if ((node as XmlElement).FirstChild != null)
                        {
                            // Elements without a text child, such as those saved for a null
                            // checkbox state, are skipped.
                            string firstChildValue = (node as XmlElement).FirstChild.Value;

                            switch (control.GetType().Name)
                            {
                                case "CheckBox":
                                    (control as CheckBox).IsChecked = Boolean.Parse(firstChildValue);
                                    break;

                                case "ComboBox":
                                    ComboBox combo = control as ComboBox;

                                    switch (combo.Name)
                                    {
                                        case "cboEventResponsible":
                                        case "cboRemindResponsible":
                                            // A stored user who is no longer active gives index
                                            // -1, which leaves the combo box empty until the
                                            // defaults below.
                                            combo.SelectedIndex = _UserItems.FindIndex(x => x.Name == firstChildValue);
                                            break;

                                        default:
                                            combo.Text = firstChildValue;
                                            break;
                                    }
                                    break;

                                case "RadioButton":
                                    (control as RadioButton).IsChecked = Boolean.Parse(firstChildValue);
                                    break;

                                case "DateTimePicker":
                                    // An empty or past stored date is replaced by now plus the
                                    // offset, so a restored reminder is always in the future.
                                    // Parsing uses the current culture.
                                    if (firstChildValue.Length == 0 || DateTime.Parse(firstChildValue) <= DateTime.Now)
                                    {
                                        int iDayCount = ReadRemindOffsetInDays();
                                        dtpReminder.SelectedDateTime = DateTime.Now.AddDays(iDayCount);
                                    }
                                    else
                                    {
                                        dtpReminder.SelectedDateTime = DateTime.Parse(firstChildValue);
                                    }
                                    break;
                            }
                        }
                    }
                }
            }

            // Defaults after restoring: the first subject item and the current user. When both
            // options are checked, the activity subject gets focus last and keeps it.
            if (cboEventSubject.Text.Length == 0)
            {
                cboEventSubject.SelectedIndex = 0;
            }

            if (cboEventSubject2.Text.Length == 0)
            {
                cboEventSubject2.SelectedIndex = 0;
            }

            if (cboEventResponsible.Text.Length == 0)
            {
                cboEventResponsible.SelectedIndex = _UserItems.FindIndex(x => x.Name == _orgDB.Users.CurrentUser.Name);
            }

            if (cboRemindResponsible.Text.Length == 0)
            {
                cboRemindResponsible.SelectedIndex = _UserItems.FindIndex(x => x.Name == _orgDB.Users.CurrentUser.Name);
            }

            if (chkRemindOption.IsChecked == true)
            {
                cboEventSubject2.Focus();
            }

            if (chkAddActivities.IsChecked == true)
            {
                cboEventSubject.Focus();
            }

        }
        /// <summary>
        /// The saved settings are rebuilt entirely from the current controls by
        /// CreateSettingDomObject rather than merged with what was read. Failures are rethrown as
        /// ApplicationException carrying the original message.
        /// </summary>
        private void SaveConfigAsPrivateProperty()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            try
            {
                ReadConfigAsPrivateProperty();

                CreateSettingDomObject();
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                throw new ApplicationException("GUI.SaveConfigAsPrivateProperty: " + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>
        /// Collects checkboxes, combo boxes, radio buttons and date pickers in the order of the
        /// visual tree, one type after another; only controls present in the visual tree at call
        /// time are found.
        /// </summary>
        private void SetConfigControls()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            _SettingControls.Clear();

            foreach (CheckBox control in FindVisualChildren<CheckBox>(this))
            {
                _SettingControls.Add(control);
            }
            foreach (ComboBox control in FindVisualChildren<ComboBox>(this))
            {
                _SettingControls.Add(control);
            }
            foreach (RadioButton control in FindVisualChildren<RadioButton>(this))
            {
                _SettingControls.Add(control);
            }
            foreach (DateTimePicker control in FindVisualChildren<DateTimePicker>(this))
            {
                _SettingControls.Add(control);
            }
        }
        private XmlDocument CreateSettingDomObject()
        {
            try
            {
                _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

                // The document has an XML declaration and a Settings root with one child element
                // per collected control, named after the control.
                XmlDocument domObject = new XmlDocument();
                domObject.AppendChild(domObject.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'"));
                XmlNode root = domObject.CreateNode(XmlNodeType.Element, "Settings", "");

                foreach (Control control in _SettingControls)
                {
                    string controlName = control.Name;
                    string controlType = control.GetType().Name;
                    string controlSettingValue = String.Empty;
                    XmlNode settingNode;

                    switch (controlType)
                    {
                        case "CheckBox":
                            // A nullable bool renders as "True" or "False", or as an empty string
                            // when unset; an empty value gives an element without text.
                            controlSettingValue = (control as CheckBox).IsChecked.ToString();
                            break;

                        case "ComboBox":
                            if ((control as ComboBox).Text != null)
                            {
                                ComboBox combo = control as ComboBox;
                                switch (combo.Name)
                                {
                                    case "cboEventResponsible":
                                    case "cboRemindResponsible":
                                        // Responsible combo boxes store the user's Name, not the
                                        // displayed text, so the value can be matched back through
                                        // FindIndex.
                                        controlSettingValue = (combo.SelectedItem as UserNameFullname)?.Name ?? String.Empty;
                                        break;

                                    default:
                                        controlSettingValue = combo.Text;
                                        break;
                                }
                            }
                            break;

                        case "DateTimePicker":
                            // While reminders are enabled, an empty or past date stores now plus
                            // the offset; otherwise the picker's date is stored with ToString and
                            // later read back with DateTime.Parse.
                            if (dtpReminder.IsEnabled && ((control as DateTimePicker).SelectedDateTime == null || (control as DateTimePicker).SelectedDateTime <= DateTime.Now))
                            {
                                int iDayCount = ReadRemindOffsetInDays();
                                controlSettingValue = DateTime.Now.AddDays(iDayCount).ToLongTimeString();
                            }
                            else
                            {
                                controlSettingValue = (control as DateTimePicker).SelectedDateTime.ToString();
                            }
                            break;

                        case "RadioButton":
                            controlSettingValue = (control as RadioButton).IsChecked.ToString();
                            break;
                    }

                    settingNode = domObject.CreateNode(XmlNodeType.Element, controlName, "");
                    // The value is assigned as InnerText, so markup characters such as '<' or '&'
                    // are escaped rather than parsed.
                    settingNode.InnerText = controlSettingValue;
                    root.AppendChild(settingNode);
                }
                domObject.AppendChild(root);

                // Writing happens here, so every caller of CreateSettingDomObject also saves the
                // settings.
                WriteConfigAsPrivateProperty(domObject);

                return domObject;

            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
                throw new ApplicationException("SerialMailDialog.CreateSettingDomObject: " + Environment.NewLine + ex.Message);
            }
        }

        // Filling combo boxes
        private void FillComboxFromDB(ComboBox combo, string[]? items, bool firstItemIsBlank = false)
        {
            // Clears the combo box, optionally adds a blank first entry, then adds the items; null
            // items leave only the optional blank.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            combo.Items.Clear();

            if (firstItemIsBlank)
            {
                combo.Items.Add(""); // Add an empty first item for selection purpose
            }

            if (items != null)
            {
                foreach (string item in items)
                {
                    combo.Items.Add(item);
                }
            }
        }
        private void FillCombox(ComboBox combo, List<string> items, bool firstItemIsBlank = false)
        {
            // Same as FillComboxFromDB for a list; the list must not be null.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            combo.Items.Clear();

            if (firstItemIsBlank)
            {
                combo.Items.Add(""); // Add an empty first item for selection purpose
            }

            foreach (string item in items)
            {
                combo.Items.Add(item);
            }
        }
        private void FillComboxUsers(ComboBox combo)
        {
            // Binds ItemsSource to the shared list instance, so BuildUserNameAndFullnames must
            // replace the list before this is called.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            combo.ItemsSource = _UserItems;
        }

        // Preparaing data
        private void BuildUserNameAndFullnames()
        {
            // Keeps active users only and skips the name DEVELOPMENT in any letter case, using
            // ToUpper.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            _UserItems = new List<UserNameFullname>();

            foreach (User orgUser in _orgDB.Users)
            {
                if (orgUser.Active && orgUser.Name.ToUpper() != "DEVELOPMENT")
                {
                    _UserItems.Add(new UserNameFullname
                    {
                        Name = orgUser.Name,
                        Fullname = orgUser.FullName
                    });
                }
            }
        }

        private List<String> BuildTemplateFilenames()
        {
            // Returns bare file names of "*.osm" files in the template folder, or an empty list
            // when the folder is missing.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            List<string> items = new List<string>();

            if (Directory.Exists(_template.Path))
            {
                items = Directory.GetFiles(_template.Path, $"*.{_TemplateFileExtension}").Select(file => Path.GetFileName(file)).ToList();
            }

            return items;
        }

        private bool IsEnabledChkResetMarks()
        {
            // Same rule as IsChkResetMarksEnabled: true when the selection involves marks, so
            // unmarking after sending only applies then.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            if (optMarkedAdresses.IsChecked == true || optWithMarkedContacts.IsEnabled == true && optWithMarkedContacts.IsChecked == true || optMarkedContacts.IsChecked == true)
            {
                return true;
            }
            return false;

        }

        private static IEnumerable<T> FindVisualChildren<T>(DependencyObject depObj) where T : DependencyObject
        {
            // Depth-first and lazy: each child is yielded before its own descendants, and a
            // match's descendants are still searched, so nested matching controls are all found.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            if (depObj != null)
            {
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(depObj); i++)
                {
                    DependencyObject child = VisualTreeHelper.GetChild(depObj, i);

                    if (child != null && child is T)
                    {
                        yield return (T)child;
                    }

                    foreach (T childOfChild in FindVisualChildren<T>(child))
                    {
                        yield return childOfChild;
                    }

                }
            }
        }
        // Fetch e-mail addresses

        private List<EMailAddress> GetReceiverEMails()
        {
            // Builds the recipient list from the radio buttons: the address branch adds addresses
            // plus their contacts, and the contact branch fetches contacts alone. If options from
            // both groups were checked, the contact branch replaces the contact list.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            List<EMailAddress> eAddressEntries = new List<EMailAddress>();
            List<EMailAddress> eAddressContacts = new List<EMailAddress>();
            List<EMailAddress> eAddressListAll;

            // Including locked records empties the exclusion list; otherwise locked address IDs
            // are read first, because both fetch methods filter against them.
            if (chkConsiderLockedRecords.IsChecked == true)
            {
                _LockecAddressIDs = new List<string>();
            }
            else
            {
                _LockecAddressIDs = GetLockecAddressIDs();
            }

            // Addresses
            if (optAllAdresses.IsChecked == true)
            {
                eAddressEntries = GetReceiverEMails_Addresses();

                // With Contacts
                if (optWithAllContacts.IsChecked == true)
                {
                    // All contacts
                    eAddressContacts = GetReceiverEMails_Contacts();
                }
                else if (optWithMarkedContacts.IsChecked == true)
                {
                    // Marked contacts
                    eAddressContacts = GetReceiverEMails_Contacts(onlyMarkedContacts: true);
                }
            }
            else if (optMarkedAdresses.IsChecked == true)
            {
                // Marked addresses must be fetched before contacts, because that call refreshes
                // _MarkedcAddressIDs, which the contact fetch then filters on.
                eAddressEntries = GetReceiverEMails_Addresses(onlyMarkedAddresses: true);

                // With Contacts
                if (optWithAllContacts.IsChecked == true)
                {
                    // All contacts
                    eAddressContacts = GetReceiverEMails_Contacts(onlyMarkedAddresses: true);
                }
                else if (optWithMarkedContacts.IsChecked == true)
                {
                    // Marked contacts
                    eAddressContacts = GetReceiverEMails_Contacts(onlyMarkedContacts: true, onlyMarkedAddresses: true);
                }
            }

            // Contacts
            if (optAllContacts.IsChecked == true)
            {
                eAddressContacts = GetReceiverEMails_Contacts();
            }
            else if (optMarkedContacts.IsChecked == true)
            {
                // Positional true means marked contacts only, with no address filter.
                eAddressContacts = GetReceiverEMails_Contacts(true);
            }

            // Combine..
            eAddressListAll = eAddressEntries.Concat(eAddressContacts).ToList().OrderBy(o => o.AddressID).ToList();

            // Sorted by AddressID as strings, so "10" comes before "9". OrderBy is stable and
            // addresses were concatenated first, so an address entry precedes its contacts with
            // the same ID.
            return eAddressListAll;
        }

        private List<String> GetLockecAddressIDs()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Reads the IDs of addresses whose trimmed Sperrvermerk is not empty; the result array
            // is indexed [field, row], and GetLength(1) is the row count.
            Table orgTable = _orgDB.Tables[_tblNameAdressen];

            ParserRequest[] orgFields =
            {
                 _orgDB.Parser.CreateRequest($"{_tblNameAdressen}->{_fldNameID}"),
            };

            String requestStr = $"Len(Trim({_tblNameAdressen}->{_fldNameSperrvermerk}))>0";

            List<string> addressIDs = new List<string>();

            ParserRequest orgRequest = _orgDB.Parser.CreateRequest(requestStr);

            Array orgFieldsArray = orgFields;
            Array orgEntriesAdress = orgTable.GetValues(ref orgFieldsArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams, orgRequest);

            for (int i = 0; i < orgEntriesAdress.GetLength(1); i++)
            {
                addressIDs.Add(orgEntriesAdress.GetValue(0, i).ToString());
            }
            return addressIDs;
        }
        private List<String> GetMarkedcAddressIDs()
        {
            // Same query shape as GetLockecAddressIDs, filtered by the Marked function on
            // Adressen.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            Table orgTable = _orgDB.Tables[_tblNameAdressen];

            ParserRequest[] orgFields =
            {
                 _orgDB.Parser.CreateRequest($"{_tblNameAdressen}->{_fldNameID}"),
            };

            String requestStr = $"Marked(\"{_tblNameAdressen}\")";

            List<string> addressIDs = new List<string>();

            ParserRequest orgRequest = _orgDB.Parser.CreateRequest(requestStr);

            Array orgFieldsArray = orgFields;
            Array orgEntriesAdress = orgTable.GetValues(ref orgFieldsArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams, orgRequest);

            for (int i = 0; i < orgEntriesAdress.GetLength(1); i++)
            {
                addressIDs.Add(orgEntriesAdress.GetValue(0, i).ToString());
            }
            return addressIDs;
        }

        private List<EMailAddress> GetReceiverEMails_Addresses(bool onlyMarkedAddresses = false)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Fetches the EMail() value and ID of each address, optionally only marked ones. The
            // OID read at index -2 is requested with the ReturnOid flag, and the marked ID list is
            // refreshed for the contact fetch.
            Table orgTable = _orgDB.Tables[_tblNameAdressen];

            ParserRequest[] orgFields =
            {
                 _orgDB.Parser.CreateRequest("EMail()"),
                 _orgDB.Parser.CreateRequest($"{_tblNameAdressen}->{_fldNameID}"),
            };

            String requestStr = "True";

            List<EMailAddress> receiverEMailAddresses = new List<EMailAddress>();

            if (onlyMarkedAddresses)
            {
                requestStr = requestStr + $" AND Marked(\"{_tblNameAdressen}\")";
                _MarkedcAddressIDs = GetMarkedcAddressIDs();
            }
            else
            {
                _MarkedcAddressIDs = new List<string>();
            }

            ParserRequest orgRequest = _orgDB.Parser.CreateRequest(requestStr);

            Array orgFieldsArray = orgFields;
            Array orgEntriesAdress = orgTable.GetValues(ref orgFieldsArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams | OrgDbGetValuesEnum.OrgdGetVal_optSortIndex | OrgDbGetValuesEnum.OrgdGetVal_optReturnOid, orgRequest);

            for (int i = 0; i < orgEntriesAdress.GetLength(1); i++)
            {
                string recordOid = orgEntriesAdress.GetValue(-2, i).ToString();
                // Addresses are trimmed before use; an empty result still becomes an entry, which
                // the send loop logs as having no address.
                string email = orgEntriesAdress.GetValue(0, i).ToString().Trim();   // Limi needs trimmed string!
                string addressID = orgEntriesAdress.GetValue(1, i).ToString();

                string addressName = _AddressNames.ContainsKey(addressID) ? _AddressNames[addressID] : "";

                // Locked addresses are dropped here, after the query, by their ID.
                if (!_LockecAddressIDs.Contains(addressID))
                {
                    receiverEMailAddresses.Add(new EMailAddress(email, addressID, addressName, orgTable.Name, recordOid));
                }
            }

            return receiverEMailAddresses;
        }
        private List<EMailAddress> GetReceiverEMails_Contacts(bool onlyMarkedContacts = false, bool onlyMarkedAddresses = false)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Fetches each contact's EMailPerson() value, its address ID, its own ID and its name.
            // Marked contacts are filtered in the query; marked addresses are filtered afterwards.
            Table orgTable = _orgDB.Tables[_tblNameAnsprechpartner];

            ParserRequest[] orgFields =
            {
                 _orgDB.Parser.CreateRequest("EMailPerson()"),
                 _orgDB.Parser.CreateRequest($"{_tblNameAnsprechpartner}->{_fldNameAdressID}"),
                 _orgDB.Parser.CreateRequest($"{_tblNameAnsprechpartner}->{_fldNameID}"),
                 _orgDB.Parser.CreateRequest($"{_tblNameAnsprechpartner}->{_fldNameName}"),
            };

            String requestStr = "True";
            if (onlyMarkedContacts)
            {
                requestStr = $"Marked(\"{_tblNameAnsprechpartner}\")=True";
                // filter by onlyMarkedAddresses will take place later
            }

            List<EMailAddress> receiverEMailAddresses = new List<EMailAddress>();

            ParserRequest orgRequest = _orgDB.Parser.CreateRequest(requestStr);

            Array orgFieldsArray = orgFields;
            Array orgEntriesContact = orgTable.GetValues(ref orgFieldsArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams | OrgDbGetValuesEnum.OrgdGetVal_optSortIndex | OrgDbGetValuesEnum.OrgdGetVal_optReturnOid, orgRequest);

            for (int i = 0; i < orgEntriesContact.GetLength(1); i++)
            {
                string recordOid = orgEntriesContact.GetValue(-2, i).ToString();
                string email = orgEntriesContact.GetValue(0, i).ToString().Trim();   // Limi needs trimmed string!
                string addressID = orgEntriesContact.GetValue(1, i).ToString();
                string contactID = orgEntriesContact.GetValue(2, i).ToString();
                string contactName = orgEntriesContact.GetValue(3, i).ToString();

                string addressName = _AddressNames.ContainsKey(addressID) ? _AddressNames[addressID] : "";

                // Relies on _MarkedcAddressIDs as left by the last address fetch; a contact whose
                // address is not in it is skipped.
                if (onlyMarkedAddresses)
                {
                    // Filtering for onlyMarkedAddresses
                    if (!_MarkedcAddressIDs.Contains(addressID))
                    {
                        continue;
                    }
                }

                if (!_LockecAddressIDs.Contains(addressID))
                {
                    // Contact entries carry the contact ID and name, which BuildReceipientBlock
                    // uses to tell them apart from address entries.
                    receiverEMailAddresses.Add(new EMailAddress(email, addressID, addressName, orgTable.Name, recordOid, contactID, contactName));
                }
            }

            return receiverEMailAddresses;
        }

        private void SelectFirstItemInComboBox(ComboBox comboBox)
        {
            // Selects the first entry only when the combo box has items, which avoids setting an
            // index on an empty list.
            if (comboBox.Items.Count > 0)
            {
                comboBox.SelectedIndex = 0;
            }
        }

        private string GenerateActivity(EMailAddress eMailAddress, string type, string processSubject, string responsible, string mailSubject, DateTime date, bool linkRecord, bool done)
        {
            // Finds or creates a process for the recipient's address and subject, then inserts an
            // activity under it in the second session. Errors are only logged, and the empty OID
            // that results tells callers that no activity exists.
            string newActivityOid = "";
            try
            {
                _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

                Table orgTableEntries = _orgDBNewSession.Tables[_tblNameVorgaenge];
                Table orgTableActivites = _orgDBNewSession.Tables[_tblNameAktivitaeten];

                string processID = GetProcessID(eMailAddress, processSubject, responsible);

                // Without a process ID no activity is created and the method returns an empty OID.
                if (processID.Length > 0)
                {
                    // Starts from a fresh default record and fills type, subject, date,
                    // responsible user, receiver name and done flag before inserting.
                    orgTableActivites.Record = orgTableActivites.get_DefaultRecord(false);
                    orgTableActivites.Fields[_fldNameVorgangID].Value = processID;
                    orgTableActivites.Fields[_fldNameTyp].Value = type;
                    orgTableActivites.Fields[_fldNameBetreff].Value = mailSubject;
                    orgTableActivites.Fields[_fldNameDatum].Value = date;
                    orgTableActivites.Fields[_fldNameVerantwortlich].Value = responsible;
                    orgTableActivites.Fields[_fldNameEmpfaenger].Value = GetReceiverInActivity();
                    orgTableActivites.Fields[_fldNameDone].Value = done;

                    if (linkRecord)
                    {
                        // Links the activity to the start record through the ID read at the start
                        // of the run.
                        orgTableActivites.Fields["AusgangsDokumentID"].Value = _docID;
                    }
                    orgTableActivites.Insert();
                    // The OID of the inserted record is returned so the mail can later be stored
                    // in its Dokument field.
                    newActivityOid = (orgTableActivites.RecordOid);
                    _logger.Info("New Activity-record was created.");
                }
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
            }
            return newActivityOid;
        }

        private void GetInfoFromOrgDatabase()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Creates the reminder offset property with the default of 7 days the first time this
            // user opens the dialog.
            if (! _orgDB.Users.CurrentUser.PrivateProperties.IsItem(_OSFM_RemindOffsetInDays))
            {
                _orgDB.Users.CurrentUser.PrivateProperties.Create(_OSFM_RemindOffsetInDays, _OSFM_RemindOffsetInDaysDefaultValue);
            }

            _AddressNames = GetAddressNames();
        }
        private Dictionary<string, string> GetAddressNames()
        {
            // Reads ID and Name of every address; for duplicate IDs the first name read is kept.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            Dictionary<string, string> entries = new Dictionary<string, string>();

            ParserRequest[] orgFields =
            {
                 _orgDB.Parser.CreateRequest($"{_tblNameAdressen}->{_fldNameID}"),
                 _orgDB.Parser.CreateRequest($"{_tblNameAdressen}->{_fldNameName}"),
            };


            Table orgTableAdresses = _orgDB.Tables[_tblNameAdressen];

            Array orgFieldsArray = orgFields;
            Array orgEntriesAddresses = orgTableAdresses.GetValues(ref orgFieldsArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams);

            for (int i = 0; i < orgEntriesAddresses.GetLength(1); i++)
            {
                string addressID = orgEntriesAddresses.GetValue(0, i).ToString();
                string addressName = orgEntriesAddresses.GetValue(1, i).ToString();

                if (!entries.ContainsKey(addressID))
                {
                    entries.Add(addressID, addressName);
                }
            }
            return entries;
        }

        private string TakeContactEmailFromAddress(EMailAddress eMailAddress)
        {
            if (eMailAddress.TableName == _tblNameAnsprechpartner)
            {
                if (eMailAddress.Email.Length == 0)
                {
                }
            }
            return "";
        }
        private string GetProcessID(EMailAddress eMailAddress, string processSubject, string responsible)
        {
            // Returns the ID of an existing process for this address with the given subject and an
            // empty Pfad, or of a newly inserted one. Returns empty when the recipient's record is
            // not found or an error occurs.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");
            string processID = "";
            try
            {
                Table orgTableEntries = _orgDBNewSession.Tables[_tblNameVorgaenge];

                if (_orgDBNewSession.Tables[eMailAddress.TableName].FindOid(eMailAddress.RecordOid))
                {
                    // Search existing.
                    ParserRequest[] orgFieldsEntries =
                    {
                        _orgDBNewSession.Parser.CreateRequest($"{_tblNameVorgaenge}->{_fldNameBetreff}"),
                        _orgDBNewSession.Parser.CreateRequest($"{_tblNameVorgaenge}->{_fldNameID}")
                    };

                    // The subject is placed inside double quotes in the parser expression, so
                    // matching is on the exact subject text.
                    String requestStrEntries = $"{_tblNameVorgaenge}->{_fldNameAdressID}=\"{eMailAddress.AddressID}\" AND {_tblNameVorgaenge}->{_fldNameBetreff}=\"{processSubject}\" AND {_tblNameVorgaenge}->{_fldNamePfad}=\"{String.Empty}\"";

                    ParserRequest orgRequestForEntries = _orgDBNewSession.Parser.CreateRequest(requestStrEntries);

                    Array orgFieldsEntriesArray = orgFieldsEntries;
                    Array orgEntries = orgTableEntries.GetValues(ref orgFieldsEntriesArray, -1, OrgDbGetValuesEnum.OrgdGetVal_optUseAdditionalParams | OrgDbGetValuesEnum.OrgdGetVal_optSortIndex | OrgDbGetValuesEnum.OrgdGetVal_optReturnOid, orgRequestForEntries);

                    if (orgEntries.GetLength(1) > 0)
                    {
                        // Takes the ID column, index 1, of the first matching row and focuses that
                        // process record.
                        processID = (orgEntries.GetValue(1, 0)).ToString();
                        orgTableEntries.FindOid(processID);  // activate this record
                        _logger.Info("Existing Process-record was found.");
                    }
                    else
                    {
                        //Create new processID

                        orgTableEntries.Record = orgTableEntries.get_DefaultRecord(false);
                        // A new process gets only the subject and responsible user from here; the
                        // ID is read back from the record after Insert.
                        orgTableEntries.Fields[_fldNameBetreff].Value = processSubject;
                        orgTableEntries.Fields[_fldNameVerantwortlich].Value = responsible;
                        orgTableEntries.Insert();
                        processID = orgTableEntries.Fields["ID"].Value as string;

                        _logger.Info("New Process-record was created.");
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Error(MethodBase.GetCurrentMethod().Name + "()..." + ex.Message);
            }
            return processID;
        }

        private void RefershTable(string tablename)
        {
            // Setting ShowMarked off and on again makes the table reload its marked view; tables
            // that do not exist are ignored.
            if (_orgDB.Tables.IsItem(tablename))
            {
                Table orgTable = _orgDB.Tables[tablename];

                orgTable.ShowMarked = false;
                orgTable.ShowMarked = true;
            }
        }

        private string GetReceiverInActivity()
        {
            // Parameter for pdj function NamePerson()

            string customFuntionName = "NamePerson";
            string filterContent = string.Empty;

            // Uses the custom parser function NamePerson when it exists and returns text;
            // otherwise falls back to the name of the address currently focused in the second
            // session.
            if (_orgDBNewSession.Parser.CustomFunctions.IsItem(customFuntionName))
            {
                filterContent = _orgDBNewSession.Parser.CreateRequest($"{customFuntionName}()").Evaluate().ToString();
            }

            // No function was found ...
            if (filterContent.Length == 0)
            {
                filterContent = _orgDBNewSession.Tables[_tblNameAdressen].Fields["Name"].Value.ToString();
            }

            return filterContent;
        }
        private string BuildReceipientBlock(EMailAddress emailAddress)
        {
            // Example for a contact: "Ansprechpartner: N, ID: 17, E-Mail-Adresse: e | Adressen: A,
            // ID: 5". An address entry has no contact ID and shows only the first part with its
            // own name and ID.
            string ReceipientBlock = String.Empty;

            string tableNamePart = emailAddress.ContactID.Length == 0 ? _tblNameAdressen : _tblNameAnsprechpartner;
            string namePart = emailAddress.ContactID.Length == 0 ? emailAddress.AddressName : emailAddress.ContactName; ;
            string idPart = emailAddress.ContactID.Length == 0 ? emailAddress.AddressID : emailAddress.ContactID;
            string emailPart = emailAddress.Email;

            ReceipientBlock = String.Format("{0}: {1}, ID: {2}, E-Mail-Adresse: {3}", tableNamePart, namePart, idPart, emailPart);

            if (emailAddress.ContactID.Length > 0)
            {
                ReceipientBlock = String.Format("{0} | {1}", ReceipientBlock, BuildAddressBlock(emailAddress));

            }
            return ReceipientBlock;
        }
        private string BuildAddressBlock(EMailAddress emailAddress)
        {
            // Short address part appended to contact lines, giving the owning address's name and
            // ID.
            return String.Format("{0}: {1}, ID: {2}", _tblNameAdressen, emailAddress.AddressName, emailAddress.AddressID);
        }

        private string BuildSendInfoLine(String sendResult, EMailAddress emailAddress)
        {
            // Line layout: "time | result | recipient block", with the time in the current
            // culture's default format.
            string recpt = BuildReceipientBlock(emailAddress);
            return String.Format("{0} | {1} | {2}", DateTime.Now, sendResult, recpt);
        }
        private void AppendNotSetLinesInTextFile()
        {
            // Writes one block listing every current recipient not flagged as sent, each indented
            // on its own line, after a cancellation header.
            String lines = String.Format("{0}{1} Mailversendung wurde abgebrochen!", Environment.NewLine, DateTime.Now);
            lines = String.Format("{0}{1}Nicht versendet:", lines, Environment.NewLine);

            foreach (EMailAddress eMailAddress in ReceiverEMailAddresses)
            {
                if (!eMailAddress.IsSent)
                {
                    string recpt = BuildReceipientBlock(eMailAddress);
                    lines = String.Format("{0}{1}    {2}", lines, Environment.NewLine, recpt);
                }
            }
            AppendLineInTextFile(lines);
        }
        private void AppendLineInTextFile(String line)
        {
            // AppendText creates the file if missing and opens it anew on each call, so every line
            // reaches the disk before the next mail is attempted.
            using (StreamWriter file = File.AppendText(_reportFilePath))
            {
                file.WriteLine(line);
                file.Close();
            }
        }

        private void EnableControls()
        {
            // All five controls are disabled exactly while the status is Busy, so calling this
            // before and after a run toggles them.
            gbxDataSource.IsEnabled = _sendStatus != SendStatus.Busy;
            gbxOptions.IsEnabled = _sendStatus != SendStatus.Busy;
            gbxTemplate.IsEnabled = _sendStatus != SendStatus.Busy;
            cmdSaveConfig.IsEnabled = _sendStatus != SendStatus.Busy;
            cmdRun.IsEnabled = _sendStatus != SendStatus.Busy;
        }

        private string RemoveAllLinks(string text)
        {
            // Removes opening tags starting with "<a href=" (matching lazily up to the first ">")
            // and every "</a>", keeping the link text. Example: "<a href=\"x\">Go</a>" gives "Go".
            // Matching is case-sensitive.
            string result = text;

            Regex regexObj = new Regex("\\<a href=.*?\\>");
            result = regexObj.Replace(result, "");

            Regex regexObj2 = new Regex("\\</a\\>");
            result = regexObj2.Replace(result, "");

            return result;
        }
        private string ConvertRelativePathesToAbsolute(string text)
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            // Each img src that is not rooted becomes "<template folder>\Bilder und
            // Anhänge\<src>". String.Replace replaces that text everywhere in the body, not only
            // inside the matched tag.
            string result = text;
            foreach (Match match in Regex.Matches(result, "<img.+?src=[\"'](.+?)[\"'].+?>", RegexOptions.IgnoreCase | RegexOptions.Multiline))
            {
                string href = match.Groups[1].Value;

                if (!Path.IsPathRooted(href))
                {
                    result = result.Replace(href, string.Format(@"{0}\Bilder und Anhänge\{1}", Path.GetDirectoryName(_template.Filename), href));
                }
            }
            return result;
        }

        private bool IsValidSetting()
        {
            // Each check applies only when its control is enabled, so disabled options never block
            // a run.
            string result = string.Empty;

            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            if (cboEventSubject.IsEnabled && cboEventSubject.Text.Trim().Length == 0)
            {
                WarnColorEventSubject = Brushes.Red;
                result = String.Format("{0}{1}{1}{2}", result, Environment.NewLine, _warnTextSubject);
            }

            if (cboEventSubject2.IsEnabled && cboEventSubject2.Text.Trim().Length == 0)
            {
                WarnColorEventSubject2 = Brushes.Red;
                result = String.Format("{0}{1}{1}{2}", result, Environment.NewLine, _warnTextSubject2);
            }

            if (dtpReminder.IsEnabled && dtpReminder.SelectedDateTime <= DateTime.Now)
            {
                WarnColorReminder = Brushes.Red;
                dtpReminder.SetColor("Red");
                result = String.Format("{0}{1}{1}{2}", result, Environment.NewLine, _warnTextReminder);
            }

            if (result.Length > 0)
            {
                // Every message was prefixed with two line breaks; Substring(4) drops the first
                // pair, which is four characters with Windows line endings.
                result = result.Substring(4) + Environment.NewLine;
                MessageWindow.ShowWarningWindow("Es sind noch Fehler im Dialog", result);
            }

            // True only when no check added a message; a failed check has already shown the
            // warning window.
            return result.Length == 0;
        }

        private int ReadRemindOffsetInDays()
        {
            // Returns the stored offset when it parses as an integer, otherwise 7; a missing
            // property is created with 7.
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod().Name + "()...");

            int result = _OSFM_RemindOffsetInDaysDefaultValue;
            if (_orgDB.Users.CurrentUser.PrivateProperties.IsItem(_OSFM_RemindOffsetInDays))
            {
                int dayCount;
                if (Int32.TryParse(_orgDB.Users.CurrentUser.PrivateProperties[_OSFM_RemindOffsetInDays].Value.ToString(), out dayCount))
                {
                    result = dayCount;
                }
            }
            else
            {
                _orgDB.Users.CurrentUser.PrivateProperties.Create(_OSFM_RemindOffsetInDays, _OSFM_RemindOffsetInDaysDefaultValue);
            }
            return result;
        }
        private void SetWindowLocationAndSize()
        {
            // Width and height are applied only when positive, and a saved minimized state is not
            // restored, so the window never reopens minimized.
            UserPreferences prefs = new UserPreferences(this.GetType().Name);
            prefs.ReadLocationAndSize();

            Top = prefs.WinTop;
            Left = prefs.WinLeft;
            Width = (prefs.WinWidth > 0) ? prefs.WinWidth : Width;
            Height = (prefs.WinHeight > 0) ? prefs.WinHeight : Height;
            WindowState = (prefs.WinState != System.Windows.WindowState.Minimized) ? prefs.WinState : WindowState;
        }

        private void SaveWindowLocationAndSize()
        {
            // Saves position, size and state under the class name, which SetWindowLocationAndSize
            // reads back.
            UserPreferences prefs = new UserPreferences(this.GetType().Name);

            prefs.WinTop = Top;
            prefs.WinLeft = Left;
            prefs.WinWidth = Width;
            prefs.WinHeight = Height;
            prefs.WinState = WindowState;

            prefs.SaveLocationAndSize();
        }

        private void BackToStartPoint()
        {
            // Returns the original session to the start record captured in the constructor; with
            // no captured OID nothing moves.
            if (_startRecordOid.Length > 0)
            {
                 _orgDB.Tables[_startTableName].FindOid(_startRecordOid);
            }
        }

        private string GetExternalDocumentSaveAbsolutePath(string tableName)
        {
            // The path expression property is evaluated first; if it yields nothing, the plain
            // path property is used. A result starting with ".\" is resolved against the database
            // folder.
            Table orgTable = _orgDB.Tables[tableName];

            string result = string.Empty;

            if (orgTable.Properties.IsItem(_OrgDataLinkedDocDefaultPathPrq))
            {
                string pdj = orgTable.Properties[_OrgDataLinkedDocDefaultPathPrq].Value.ToString().Trim();
                if (pdj.Length > 0)
                {
                    result = _orgDB.Parser.CreateRequest(pdj).Evaluate().ToString();
                }
            }

            if (result.Length == 0 && orgTable.Properties.IsItem(_OrgDataLinkedDocDefaultPath))
            {
                result = orgTable.Properties[_OrgDataLinkedDocDefaultPath].Value as string;
            }

            // If not absolut path -> absolut
            if (result.Length > 0 && result.Substring(0, 2) == ".\\")
            {
                // Example: ".\Docs" becomes "\Docs", which is then appended to the database
                // folder, giving "<folder>\Docs".
                result = result.Substring(1);

                string basePath = Path.GetDirectoryName(_orgDB.FileName);
                result = String.Format("{0}{1}", basePath, result);
            }

            return result;
        }

        private bool ValidateExternalDocumentSavePath(string tableName, ref string path)
        {
            // The path is checked only when the table has SaveDocumentInDatabase and it reads as
            // false; otherwise storing in the database needs no folder, and the result is true.
            bool result = true;

            Table orgTable = _orgDB.Tables[tableName];
            path = string.Empty;

            if (orgTable.Properties.IsItem(_SaveDocumentInDatabase) && !ValidateBooleanString(orgTable.Properties[_SaveDocumentInDatabase].Value.ToString()))
            {
                path = GetExternalDocumentSaveAbsolutePath(tableName);
                // An empty path counts as a missing folder, so a table without any path property
                // fails the check.
                result = Directory.Exists(path);
            }
            return result;
        }
        private bool ValidateExternalDocumentSavePathes(ref string msgStart, ref string msgActivity)
        {
            // Fills a message for each table whose external folder is unusable. The activity table
            // is checked only when it is not the start table.
            bool result;

            string path = string.Empty;
            msgStart = string.Empty;
            msgActivity = string.Empty;

            result = ValidateExternalDocumentSavePath(_startTableName, ref path);
            if (!result)
            {
                if (path.Length == 0)
                {
                    msgStart = string.Format(_warnTextExternvalPathEmpty, _startTableName);
                }
                else
                {
                    msgStart = string.Format(_warnTextExternvalPathNotExists, path, _startTableName);
                }
            }
            
            if (_startTableName != _tblNameAktivitaeten)
            {
                result = ValidateExternalDocumentSavePath(_tblNameAktivitaeten, ref path);
                if (!result)
                {
                    if (path.Length == 0)
                    {
                        msgActivity = string.Format(_warnTextExternvalPathEmpty, _tblNameAktivitaeten);
                    }
                    else
                    {
                        msgActivity = string.Format(_warnTextExternvalPathNotExists, path, _tblNameAktivitaeten);
                    }
                }
            }
            return msgStart.Length == 0 && msgActivity.Length == 0;
        }

        private bool ContinueAfterValidatingExternalDocumentSavePathes(ref bool canSaveFilesStart, ref bool canSaveFilesActivity)
        {
            // A bad activity path blocks storing only when the store-in-activity option is enabled
            // and checked. Any remaining problem is shown and the user chooses whether to send
            // anyway.
            bool result = true;
            string msgStart = string.Empty;
            string msgActivity = string.Empty;
            string msg = string.Empty;

            ValidateExternalDocumentSavePathes(ref msgStart, ref msgActivity);

            canSaveFilesStart = msgStart.Length == 0;
            canSaveFilesActivity = msgActivity.Length == 0 || !chkSaveEmailAsDocumentInActivity.IsEnabled || chkSaveEmailAsDocumentInActivity.IsChecked != true;

            if (!canSaveFilesStart || !canSaveFilesActivity)
            {
                if (!canSaveFilesStart)
                {
                    msg = msgStart + Environment.NewLine;
                }
                if (!canSaveFilesActivity)
                {
                    msg = msg + Environment.NewLine + msgActivity;
                }
                if (msg.Length > 0)
                {
                    msg = String.Format("{0}{1}{1}{2}", msg, Environment.NewLine, "Wollen Sie ohne externe Datei zu speichern E-Mails weiter versenden?");

                    // Answering "No" stops the run; answering "Yes" continues with storing
                    // disabled for the affected tables.
                    if (MessageBox.Show(msg, GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                    {
                        result = false;
                    }
                }
            }
            return result;
        }

        private bool ValidateBooleanString(string value, bool defaultReturnValue = true)
        {
            // Case-insensitive: "true", "wahr" and "1" give true, "false", "falsch" and "0" give
            // false, and any other text gives the default, which is true.
            bool result = true;
            switch (value.ToLower())
            {
                case "true":
                case "wahr":
                case "1":
                    result = true;
                    break;
                case "false":
                case "falsch":
                case "0":
                    result = false;
                    break;
                default:
                    result = defaultReturnValue;
                    break;
            }
            return result;
        }

        private string SendMessageStatusInGerman(Limilabs.Client.SMTP.SendMessageStatus sendMessageStatus)
        {
            string result = String.Empty;

            // Maps the SMTP library's send status to the German text written into the protocol;
            // unknown values give "Unbekannt".
            switch (sendMessageStatus)
            {
                case Limilabs.Client.SMTP.SendMessageStatus.Success:
                    result = "OK";
                    break;
                case Limilabs.Client.SMTP.SendMessageStatus.PartialSuccess:
                    result = "Teilerfolg";
                    break;
                case Limilabs.Client.SMTP.SendMessageStatus.Failure:
                    result = "Fehler";
                    break;
                default:
                    result = "Unbekannt";
                    break;
            }
            return result;
        }

        #endregion

        /// <summary>
        /// Status of the send run; see _sendStatus for when each value is set.
        /// </summary>
        private enum SendStatus
        {
            Lazy,
            Busy,
            Done,
            Cancel

        }
    }
}
