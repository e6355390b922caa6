using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Ribbon;
using System.Windows.Input;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using Microsoft.Win32;
using braraVio.CRM.HtmlEditor;
using braraVio.TextModule.Returns;
using braraVio.TextModule.ViewModel;

namespace braraVio.Components.HTMLEMails.GUI
{
    using GlobalConst = braraVio.Components.HTMLEMails.Setting.GlobalConst;
    /// <summary>
    /// Interaktionslogik für MailInspectorDialog.xaml
    /// </summary>
    public partial class MailInspectorDialog : RibbonWindow, INotifyPropertyChanged
    {
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        private Mail _mailOriginal = new Mail();
        private Mail _mail = new Mail();

        /// <summary>
        /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        readonly string _table;

        /// <summary>
        /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        readonly string _field;

        /// <summary>
        /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        readonly string _recOid;

        /// <summary>
         /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        readonly Database _odb;
        
        /// <summary>
        /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        bool _isTextIsChecked;

        /// <summary>
        /// Acquired in the constructor as additional data for async processing 
        /// </summary>
        bool _isHTMLIsChecked;

        /// <summary>
        /// The Creator
        /// </summary>
        /// <param name="mail"></param>
        /// <param name="table"></param>
        /// <param name="field"></param>
        /// <param name="recOid"></param>
        /// <param name="odb"></param>
        public MailInspectorDialog(Mail mail, string table, string field, string recOid, Database odb)
        {
            // Initialization runs before the readonly record fields are set, so it must not use
            // _table, _field, _recOid or _odb.
            MailInspectorDialog_Initialize(mail);
            _table = table;
            _field = field;
            _recOid = recOid;
            _odb = odb;
        }

        #region View functions
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string property)
        {
            if (PropertyChanged != null) //test, if there are events...
                PropertyChanged(this, new PropertyChangedEventArgs(property));
        }
        #endregion View functions

        #region PRESENTER Functions- Text Module
        private void ShowTextModule_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            string formattedTextModule = string.Empty;
            TextModuleInfo textModuleObj = new WindowHelper().CreateTextModuleWindowObj(_odb);


            //If there is nothing in it
            if (textModuleObj.PlainText.Length == 0)
            {
                return; //The Function is exited
            }
            // The variant of the module is picked to match the editor's current mode.
            if(UCBodyWpfhtmleditor.IsPlainText)
            {
                formattedTextModule = textModuleObj.PlainText;
            }
            else
            {
                formattedTextModule = textModuleObj.HTMLText;
            }
            // The module replaces the whole editor content.
            UCBodyWpfhtmleditor.HtmlText = formattedTextModule;

        }
        #endregion

        #region EVENT Definition
        /// <summary>
        /// legt das Event für Notify Benutzer Canceled fest
        /// </summary>
        public event EventHandler<InspectorEventArgs> UserCanceled;

        /// <summary>
        /// legt das Event für Notify User Sent fest
        /// </summary>
        public event EventHandler<InspectorEventArgs> UserMessageSending;

        #endregion EVENT Definition

        #region PROPERTYS

        #region Forward to _mail

        /// <summary>
        ///    Gets or sets the Sender property 
        /// </summary>
        public string Sender
        {
            get => _mail.Sender;
            set => _mail.Sender = value;
        }

        /// <summary>
        ///    Gets or sets the Recipients property 
        /// </summary>
        public string Recipients
        {
            // The list is joined back with ';'. For example, the entries "a" and "b" show as
            // "a;b", and a null list shows as an empty string.
            get { return ConvertListToString(_mail.Recipients); }
            set { _mail.Recipients = value.Split(';').ToList(); }
        }

        /// <summary>
        ///    Gets or sets the CCs property 
        /// </summary>
        public string CCs 
        { 
            get { return ConvertListToString(_mail.CCs); } 
            set { _mail.CCs = value.Split(';').ToList(); }
        }

        /// <summary>
        ///    Gets or sets the BCCs property 
        /// </summary>
        public string BCCs
        {
            get { return ConvertListToString(_mail.BCCs); }
            set { _mail.BCCs = value.Split(';').ToList(); }
        }

        /// <summary>
        ///    Gets or sets the Subject property 
        /// </summary>
        public string Subject
        {
            get => _mail.Subject;
            set => _mail.Subject = value;
        }

        /// <summary>
        ///    Gets or sets the BodyHtml property 
        /// </summary>
        public string BodyHtmlText
        {
            get => _mail.BodyHtmlText;
            set => _mail.BodyHtmlText = value;
        }

        /// <summary>
        ///    Gets or sets the BodyText property 
        /// </summary>
        public string BodyText
        {
            get => _mail.BodyText;
            set => _mail.BodyText = value;
        }

        /// <summary>
        /// True, wenn auf senden gedrückt wird..
        /// </summary>
        public bool IsSendSelected
        {
            get;
            set;
        }

        /// <summary>
        /// Header des Ribbontabs
        /// </summary>
        public string RibbonTabHeader
        {
            get {
                string ribbonTabHeader = string.Empty;
                // Without a template the header stays empty.
                if (_mail.TemplateFileName.Length >0)
                {
                    ribbonTabHeader = "Vorlage: " + _mail.TemplateFileName;
                }
                return ribbonTabHeader; 
            }
        }

        /// <summary>
        /// Anhänge - FileNames
        /// </summary>
        public List<string> AttachmentFileNames
        {
            get
            {
                List<string> attachmentFileNames = new List<string>();
                foreach(Attachment _att in _mail.Attachments)
                {
                    attachmentFileNames.Add(_att.FileName);
                }
                return attachmentFileNames;
            }
        }

        /// <summary>
        /// Anhänge  - FilePathes
        /// </summary>
        public List<string> AttachmentFilePathes
        {
            get
            {
                List<string> attachmentFilePathes = new List<string>();
                foreach (Attachment _att in _mail.Attachments)
                {
                    attachmentFilePathes.Add(_att.FilePath);
                }
                return attachmentFilePathes;
            }
        }

        /// <summary>
        /// Anhänge
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<Attachment> Attachments
        {
            get => _mail.Attachments;
            set
            {
                _mail.Attachments = value;
                OnPropertyChanged("Attachments");
            }
        }

        /// <summary>
        /// Auslesen, ob RadioButtonText IsChecked.
        /// </summary>
        public bool IsTextIsChecked
        {
            get => _isTextIsChecked;
            set
            {
                _isTextIsChecked = value;
                OnPropertyChanged("IsTextIsChecked");
            }
        }

        /// <summary>
        /// Getter und Setter für HTML IsChecked
        /// </summary>
        public bool IsHTMLIsChecked
        {
            get => _isHTMLIsChecked;
            set
            {
                _isHTMLIsChecked = value;
                OnPropertyChanged("IsHTMLIsChecked");
            }
        }
        #endregion Forward to _mail

        #endregion PROPERTYS

        #region COMMAND SendenCommand

        /// <summary>
        /// wenn die Textfelder Adresser und Empfänger gefüllt sind, kann auf den Sendenbutton gedrückt werden.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SendenCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // CanExecute can run before the named XAML fields exist, so a missing field disables
            // sending.
            if (TbxSender != null && TbxRecipients != null)
            {
                // This reads the TextBoxes directly. They stay in sync with Sender and Recipients
                // through the PropertyChanged update trigger.
                e.CanExecute = !string.IsNullOrWhiteSpace(TbxSender.Text) && !string.IsNullOrWhiteSpace(TbxRecipients.Text);
            }
            else
            {
                e.CanExecute = false;
            }

        }

        /// <summary>
        /// Das Senden wird ausgelöst.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SendenCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            bool shouldSend = true;

            // Because of short-circuit evaluation, the question is asked only when the subject
            // field is blank. Answering No keeps the dialog open.
            if (string.IsNullOrWhiteSpace(TbxSubject.Text) && MessageBox.Show("Möchten Sie dieses Nachricht-Element ohne Betreffangabe senden?",
                GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Exclamation) == MessageBoxResult.No)
            {
                shouldSend = false;
            }

            if (shouldSend == true) { 
                IsSendSelected = true;
                this.Close();
            }
        }
        
        /// <summary>
        /// Compare _mail and _mailOriginal, if mail has changed
        /// </summary>
        /// <returns>If mail changed - true</returns>
        private bool IsMailDirty()
        {
            string htmlBody = _mail.BodyHtmlText;

            // Removal of line breaks
            if (_mail.BodyType == BodyType.HTML)
            {
                // For HTML bodies, CR and LF are removed and the text is lowercased below. This
                // keeps line-break and letter-case differences from the editor from counting as a
                // change.
                htmlBody = htmlBody.Replace("\r", "");
                htmlBody = htmlBody.Replace("\n", "");
            }

            if (_mail.Sender != _mailOriginal.Sender)
                return true;
            if (_mail.Recipients != _mailOriginal.Recipients)
                return true;
            if (_mail.CCs != _mailOriginal.CCs)
                return true;
            if (_mail.BCCs != _mailOriginal.BCCs)
                return true;
            if (_mail.Subject != _mailOriginal.Subject)
                return true;
            if (_mail.BodyType != _mailOriginal.BodyType)
                return true;
            if (htmlBody.ToLower() != _mailOriginal.BodyHtmlText.ToLower())
                return true;

            return false;
        }
        #endregion

        /// <summary>
        /// Übetragen der Formatoptionen
        /// </summary>
        private void RefreshMail()
        {
            _mail.BodyHtmlText = UCBodyWpfhtmleditor.HtmlText;
            _mail.BodyText = UCBodyWpfhtmleditor.PlainText;
        }

        /// <summary>
        /// notifies the handler that the user canceled
        /// </summary>
        private void NotifyUserCanceled(bool saveChanges)
        {
            // Without a subscriber, nothing happens, including the restore of the original.
            if (UserCanceled != null)
            {
                //drop all changes 
                if(!saveChanges)
                {
                    // Dropping changes means swapping in the snapshot taken at open. The handler
                    // then gets the clone, not the instance that was edited.
                    _mail = _mailOriginal;
                }

                UserCanceled(this, new InspectorEventArgs { EMail = _mail, Table = _table, Field = _field, RecOid = _recOid});
            }
        }

        /// <summary>
        ///  notifies the handler that the user sent a message
        /// </summary>
        private void NotifyUserSent()
        {
            // The local copy keeps a handler that unsubscribes between the null check and the call
            // from causing a null invocation.
            var temp = UserMessageSending;
            if (temp != null)
            {
                temp(this, new InspectorEventArgs { EMail = _mail, Table = _table, Field = _field, RecOid = _recOid });
            }
        }

        #region COMMAND - SetPlainTextModeCommand
        /// <summary>
        /// IsChecked, wenn der Text nicht geändert wird.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SetPlainTextModeCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (UCBodyWpfhtmleditor != null)
            {
                e.CanExecute = !UCBodyWpfhtmleditor.IsPlainText;
            }
            else
            {
                // While the editor is not yet created, plain text mode stays enabled. HTML mode is
                // disabled in the same case, so exactly one of the two is offered.
                e.CanExecute = true;
            }
        }

        /// <summary>
        /// Der Text wird auf Oren - Text umgestellt.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SetPlainTextModeCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            UCBodyWpfhtmleditor.IsPlainText = true;
            _mail.BodyType = BodyType.PlainText;
            // In plain text mode, BodyHtmlText holds the editor's plain text rather than markup.
            _mail.BodyHtmlText = UCBodyWpfhtmleditor.PlainText;
        }
        #endregion
        #region COMMAND - SetHTMLModeCommand
        /// <summary>
        /// IsEnabled, wenn HTML aktiv.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SetHTMLModeCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (UCBodyWpfhtmleditor != null)
            {
                e.CanExecute = UCBodyWpfhtmleditor.IsPlainText;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        /// <summary>
        /// Der Text wird auf HTML umgestellt.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SetHTMLModeCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {

            UCBodyWpfhtmleditor.IsPlainText = false;
            _mail.BodyType = BodyType.HTML;

            // Switching back takes the editor's current HTML as the body.
            _mail.BodyHtmlText = UCBodyWpfhtmleditor.HtmlText;
      
        }

        #endregion
        #region COMMAND - AddAttachmentCommand

        /// <summary>
        /// Eine Datei oder mehrere Dateien sollen angehängt werden.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void AddAttachmentCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }


        /// <summary>
        /// Eine Datei oder mehrere Dateien hinzufügen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void AddAttachmentCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            List<FileInfo> filePathList = this.OpenMultiFilesDialog();

            // Null means the file dialog was cancelled, and nothing is added.
            if (filePathList != null)
            {
                foreach (FileInfo path in filePathList)
                {
                    _mail.Attachments.Add(new Attachment(path.FullName));
                }

                // Reassigning the same collection raises PropertyChanged for Attachments, so the
                // list binding is refreshed.
                this.Attachments = _mail.Attachments; 
            }
        }
        #endregion

        #region COMMAND - DeleteAttachmentsCommand

        /// <summary>
        /// Wenn eine Datei ausgewählt wurde, kann sie gelöscht werden.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DeleteAttachmentsCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (LvwAttachmentList == null)
            {
                e.CanExecute = false;
                return;
            }
            // Removing is allowed only while at least one attachment is selected.
            e.CanExecute = LvwAttachmentList.SelectedItems.Count > 0;
        }


        /// <summary>
        /// Dateien im Anhang löschen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DeleteAttachmentsCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // The selection is copied with ToList before anything is removed. Removing an item
            // changes SelectedItems while it is being enumerated.
            foreach(Attachment item in LvwAttachmentList.SelectedItems.OfType<Attachment>().ToList())
            {
                _mail.Attachments.Remove(item);
            }
        }
        #endregion

        #region COMMAND -DeleteAllAttachmentsCommand
        /// <summary>
        /// Alle Dateien im Anhang können gelöscht werden.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DeleteAllAttachmentsCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (LvwAttachmentList == null)
            {
                e.CanExecute = false;
                return;
            }
            // This counts the list's items, which come from the bound Attachments collection.
            e.CanExecute = LvwAttachmentList.Items.Count > 0;
        }

        /// <summary>
        /// Alle Dateien im Anhang werden gelöscht.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DeleteAllAttachmentsCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            _mail.Attachments.Clear();
        }

        #endregion

        #region COMMAND-ShowInfoCommand
        private void ShowInfoCommand_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        /// <summary>
        /// Fügt dieInformationen ein.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ShowInfoCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {

            var _customAttrs = Assembly.GetExecutingAssembly().GetCustomAttributes(false);
            string guid = string.Empty;
            string title = string.Empty;
            string description = string.Empty;
            string company = string.Empty;
            string copyright = string.Empty;
            string version = string.Empty;
            foreach (var objAttr in _customAttrs)
            {
                // The match is on the exact type, so subclasses of these attributes are ignored.
                if (objAttr.GetType() == typeof(System.Runtime.InteropServices.GuidAttribute))
                { guid = ((System.Runtime.InteropServices.GuidAttribute)objAttr).Value; }
                if (objAttr.GetType() == typeof(AssemblyTitleAttribute))
                { title = ((AssemblyTitleAttribute)objAttr).Title; }
                if (objAttr.GetType() == typeof(AssemblyDescriptionAttribute))
                { description = ((AssemblyDescriptionAttribute)objAttr).Description; }
                if (objAttr.GetType() == typeof(AssemblyCompanyAttribute))
                { company = ((AssemblyCompanyAttribute)objAttr).Company; }
                if (objAttr.GetType() == typeof(AssemblyCopyrightAttribute))
                { copyright = ((AssemblyCopyrightAttribute)objAttr).Copyright; }
                if (objAttr.GetType() == typeof(AssemblyFileVersionAttribute))
                { version = ((AssemblyFileVersionAttribute)objAttr).Version; }
            }
            MessageBox.Show(title + "\nVersion: " + version + "\n" + copyright + " " + company + "\n" + description + "\n\nCodierung: A. Muster, B. Beispiel\nGrafiken: C. Probe", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
        }
        #endregion COMMAND - ShowInfoCommand

        #region initialize Functions
        private void MailInspectorDialog_Initialize(Mail mail)
        {
            InitializeComponent();
            // The clone is taken before _mail is assigned, so it keeps the state the mail had when
            // the dialog opened. When a mail is passed in, _mail is that same caller object, and
            // every edit changes the caller's instance directly.
            _mailOriginal = mail == null ? new Mail() : mail.Clone();
            
            //new Mail at creating new mail
            if (mail == null)
                _mail = new Mail();
            else
                _mail = mail;


           // The XAML bindings use RelativeSource on the window, so they do not depend on this
           // DataContext.
           DataContext = new MailInspectorDialogPresenter<MailInspectorDialog, Mail>(this, _mail);


            // The two radio flags come from the body type. A body type that is neither HTML nor
            // PlainText leaves both unchecked.
            IsHTMLIsChecked = _mail.BodyType == BodyType.HTML;
            IsTextIsChecked = _mail.BodyType == BodyType.PlainText;

            OrgEditor_Initialize(_mail);

            //remove context menu from ribbon
            RibbonDialog.ContextMenu = null;
        }

        /// <summary>
        /// initialize WpfHtmlEditor as PlainText or HTMLText
        /// </summary>
        private void OrgEditor_Initialize(Mail mail)
        {
            // Any body type other than HTML is loaded as plain text.
            if (mail.BodyType == BodyType.HTML)
            {
                UCBodyWpfhtmleditor.IsPlainText = false;
                UCBodyWpfhtmleditor.HtmlText = mail.BodyHtmlText;
            }
            else
            {
                UCBodyWpfhtmleditor.IsPlainText = true;
                // Every line break style (CRLF, a lone CR, a lone LF) becomes an HTML break. For
                // example, "a\r\nb" becomes "a<br />b".
                string toHTMLPlainText = Regex.Replace(mail.BodyText, "\r\n?|\n", "<br />");
                UCBodyWpfhtmleditor.PlainText = toHTMLPlainText;
            }
        }
        #endregion

        #region Private Functions
        /// <summary>
        /// Dialog to open files. Multiselection is possible.
        /// </summary>
        /// <returns>Pathes as a string List or null, if the Dialog is canceled</returns>
        private List<FileInfo> OpenMultiFilesDialog()
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Multiselect = true;
            dlg.Title = "Wählen Sie eine oder mehrere Dateien zun Anhängen aus.";
            // The filter offers every file name.
            dlg.Filter = "Alle Dateien|*";

            // Show open file dialog box
            bool? result = dlg.ShowDialog();
            // ShowDialog returns a nullable bool. Only true counts as a confirmed selection.
            if (result == true)
            {
                List<FileInfo> fileInfoList = new List<FileInfo>();
                foreach(string filePath in dlg.FileNames)
                {
                    fileInfoList.Add(new FileInfo(filePath));
                }
                return fileInfoList;
            }

            return null;
        }

        private string ConvertListToString(List<string> list, string delimiter=";")
        {
            string stringAsList = string.Empty;
            if (list != null)
            {
                // The join always uses ';', whatever value is passed as the delimiter.
                stringAsList = string.Join(";", list.ToArray());
            }
            return stringAsList;
        }

        #endregion

        private void Window_Closed(object sender, EventArgs e)
        {
            // The editor content is copied into _mail first, so both the send and the cancel paths
            // hand out the body as it was when the window closed.
            RefreshMail();
            // IsSendSelected is set to true only by the send command just before Close. Every
            // other way of closing ends in the keep-or-drop question.
            if (IsSendSelected)
            {
                NotifyUserSent();
            }
            else
            {
                // Ask User
                if (MessageBox.Show("Möchten Sie die Änderungen übernehmen?",
                GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
                {
                    // Save changes
                    NotifyUserCanceled(true);
                }
                else
                {
                    NotifyUserCanceled(false);
                }
            }
        }

        private void Window_Unloaded(object sender, RoutedEventArgs e)
        {

        }
    }
}
