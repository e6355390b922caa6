/*
 * Exposes a COM-visible mailer that builds messages with the Limilabs MailBuilder, sends them over
 * a shared SMTP connection and records each send in a database table. A caller first calls Init
 * with the database and user, which also checks the Limilabs license. It then opens a connection
 * from a stored account, calls CreateNewMail to get a fresh builder, calls one of the Send
 * methods, and finally calls CloseSmtpConnection. A send turns a Mail into a Limilabs message via
 * ConvertToLimiMail, sends it, keeps the server replies in SMTPLog and, when asked, inserts a send
 * entry. Most public methods catch failures, log them with log4net and copy the message and
 * HResult into ErrorDescription and ErrorNumber; the Send methods do not rethrow, so COM callers
 * must check those properties.
 */
using Limilabs.Client.SMTP;
using Limilabs.Mail;
using Limilabs.Mail.Licensing;
using log4net;
using log4net.Config;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Security;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Web;
using System.Windows;

namespace braraVio.Components.HTMLEMails
{
    /// <summary>
    /// Registered for COM under the ProgId and GUID shown; with ClassInterfaceType.None, COM
    /// clients see only the members of IHtmlEmailer.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("5F887E3B-0F7A-4D32-8F14-C637BC87E7CB")]
    [ComDefaultInterface(typeof(IHtmlEmailer))]
    [ComVisible(true)]
    [ProgId("braraVio.Components.HTMLEMails.Mailer")]
    public class Mailer : IHtmlEmailer
    {
        #region private fields

        /// <summary>
        /// The log4net configuration is read from HTMLEMails.config in the folder holding this
        /// assembly, not the host process's folder, so the file must sit beside the DLL.
        /// </summary>
        private static readonly FileInfo _logConfigFileInfo = new FileInfo(Path.GetDirectoryName(Assembly.GetAssembly(typeof(Mailer)).Location) + "\\HTMLEMails.config");
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);
        /// <summary>
        /// Set only by Init; whether it is present is all that IsInitialized reports.
        /// </summary>
        private Database? _odb;
        /// <summary>
        /// Set by Init; its Name is written into every send entry.
        /// </summary>
        private User? _user;
        /// <summary>
        /// Supplies the sender address for the Send methods; replaced by OpenSmtpConnection(string,
        /// User, bool) and by SendTestMail.
        /// </summary>
        private Setting.Account? _account;

        // BraraVio SFM local variables
        private Smtp? _smtpServer;

        /// <summary>
        /// Accumulates sender, recipients and body across ConvertToLimiMail calls, so CreateNewMail
        /// must replace it before each new message or the previous message's addresses carry over.
        /// </summary>
        private MailBuilder? _mailBuilder;

        #endregion private fields


        #region public properties

        /// <summary>
        /// Cleared only by the constructor and CreateNewMail; any failure recorded since then
        /// leaves it non-empty, and CreateSendEntry derives the success flag from that.
        /// </summary>
        public string ErrorDescription { get; private set; } = string.Empty;
        /// <summary>
        /// Holds the server replies of the last completed SendMessage, one reply per line.
        /// </summary>
        public string SMTPLog { get; private set; } = string.Empty;

        #endregion public properties

        #region constructors

        /// <summary>
        /// Each instance starts log4net watching the config file, so later edits take effect
        /// without a restart, then gives the fields their empty defaults.
        /// </summary>
        public Mailer()
        {
            XmlConfigurator.ConfigureAndWatch(_logConfigFileInfo);
            InitializeGlobalVariables();
        }

        #endregion constructors

        #region public methods

        /// <summary>
        /// True once Init has stored a database, which happens before Init runs its license check;
        /// the state of the SMTP connection plays no part.
        /// </summary>
        public bool IsInitialized
        {
            get
            {
                return _odb != null;
            }
        }

        /// <summary>
        /// Holds the HResult of the last recorded exception, or 0 after a reset.
        /// </summary>
        public int ErrorNumber { get; private set; }

        /// <summary>
        /// A fresh MailBuilder drops everything added for the previous message, and the error
        /// properties are reset so the next send entry reflects only this message.
        /// </summary>
        public void CreateNewMail()
        {
            try
            {
                _mailBuilder = new MailBuilder();
                ErrorDescription = string.Empty;
                ErrorNumber = 0;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw new ApplicationException("Mailer.CreateNewMail: " + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>
        /// Needs Init first and an existing file; any failure is recorded, logged and rethrown as
        /// an ApplicationException whose text starts with the method name.
        /// </summary>
        public void AddAttachment(string filePath)
        {
            try
            {
                if (IsInitialized)
                {
                    if (File.Exists(filePath))
                    {
                        // The null-conditional call does nothing without a builder, though the
                        // constructor and CreateNewMail both create one.
                        _mailBuilder?.AddAttachment(filePath);
                    }
                    else
                        throw new ApplicationException("Mailer.AddAttachment: file not exists: " + filePath);
                }
                else
                    throw new ApplicationException("Mailer.AddAttachment: not IsInitalized!");
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw new ApplicationException("Mailer.AddAttachment: " + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>
        /// Resolves the account configured for user.Name in the database given to Init, keeps it in
        /// _account for the Send methods and connects with it. An account with an empty e-mail
        /// address stops here with a message asking the user to create a mail account.
        /// </summary>
        public void OpenSmtpConnection(string accountType, User user, bool isCstm = false)
        {
            try
            {
                _logger.Debug("Entering" + MethodBase.GetCurrentMethod()?.Name + "()...");

                _smtpServer = new Smtp();

                // GetAccountInfos reads the user's OSFM_AdressSource property to choose between
                // the user's own account and the tenant account.
                var accountInfo = GetAccountInfos(_odb, user.Name);
                _account = GetAccount(accountInfo);

                if (_account.EMail.Length == 0)
                {
                    var ex = new ApplicationException("Zum braraVio-Benutzer '" + _account.User.Name + "' wurde keine HTML-E-Mails-Konfiguration gefunden. Bitte legen Sie ein neues E-Mail-Konto an.");
                    throw ex;
                }

                OpenSmtpConnection(_account);
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + ex.Message);
                throw new ApplicationException(ex.Message);
            }
        }

        /// <summary>
        /// Connects and authenticates the shared Smtp instance with the given account. A null
        /// account leaves a new, unconnected Smtp in place and returns without error.
        /// </summary>
        public void OpenSmtpConnection(Setting.Account account)
        {
            try
            {
                _logger.Debug("Entering" + MethodBase.GetCurrentMethod()?.Name + "()...");
                Log.Enabled = true;

                _smtpServer = new Smtp();
                if (account == null)
                    return;

                if (account.EMail.Length == 0)
                {
                    var ex = new ApplicationException("Zum braraVio-Benutzer '" + account.User.Name + "' wurde keine HTML-E-Mails-Konfiguration gefunden. Bitte legen Sie ein neues E-Mail-Konto an.");
                    throw ex;
                }

                //https://www.limilabs.com/blog/c-net-smtp-client-ssl-examples
                if (!account.StartTls || account.UseSsl)
                {
                    // The certificate callback is attached unless the account uses StartTLS
                    // without SSL; it accepts a certificate with no policy errors, or any
                    // certificate when the account allows invalid ones.
                    _smtpServer.ServerCertificateValidate += (sender, e) =>
                    {
                        e.IsValid = e.SslPolicyErrors == SslPolicyErrors.None || account.IgnoreInvalidCert;
                    };
                }

                //Mail connection and authentication
                if (account.StartTls)
                {
                    // StartTLS takes precedence over UseSsl: the connection opens in plain text on
                    // the given port and is then upgraded. UseSsl alone opens an implicit TLS
                    // connection, and with neither flag the connection stays unencrypted.
                    _smtpServer.Connect(account.MailServer, account.Port);
                    _smtpServer.StartTLS();
                }
                else if (account.UseSsl)
                {
                    _smtpServer.ConnectSSL(account.MailServer, account.Port);
                }
                else
                {
                    _smtpServer.Connect(account.MailServer, account.Port);
                }

                // The stored password is decrypted just before login. SmtpAuthMethod must match
                // one of the exact strings below, case included; any other value only logs an
                // error and leaves the connection without a login.
                string pwd = StringCipher.Decrypt(account.OSFM_PasswordHash);
                // Auto lets the library pick the best mechanism the server offers; NTLM logs in
                // through SSPI as Domain\UserName.
                if (account.SmtpAuthMethod == "Auto")
                    _smtpServer.UseBestLogin(account.UserName, pwd);
                else if (account.SmtpAuthMethod == "LOGIN")
                    _smtpServer.Login(account.UserName, pwd);
                else if (account.SmtpAuthMethod == "PLAIN")
                    _smtpServer.LoginPLAIN(account.UserName, pwd);
                else if (account.SmtpAuthMethod == "CRAM-MD5")
                    _smtpServer.LoginCRAM(account.UserName, pwd);
                else if (account.SmtpAuthMethod == "NTLM")
                    _smtpServer.LoginSSPI(Limilabs.Client.Authentication.SSPIMechanism.NTLM, account.Domain + @"\" + account.UserName, pwd);
                else
                    _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()...invalid SmtpAuthMethod");
            }
            catch (SmtpResponseException srEx)
            {
                // Both handlers record the error and rethrow with a bare throw, which keeps the
                // original exception and its stack for the caller.
                SetErrorProperties(srEx);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + srEx.Message);
                throw;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Closes the shared connection if one exists; close failures are recorded and logged but
        /// never reach the caller.
        /// </summary>
        public void CloseSmtpConnection()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod()?.Name + "()...");
            if (_smtpServer == null)
                return;
            try
            {
                _smtpServer.Close();
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + ex.Message);
            }
        }

        /// <summary>
        /// Creates a uniquely named folder under OSFM_ in the user's temp directory and returns its
        /// path with a trailing backslash. With temp path C:\Temp\ and random name abcd1234.xyz the
        /// result is C:\Temp\OSFM_\abcd1234.xyz\; CreateDirectory also creates OSFM_ if it is
        /// missing.
        /// </summary>
        public string CreateTempfolder()
        {
            _logger.Debug("Entering" + MethodBase.GetCurrentMethod()?.Name + "()...");
            string folderPath = Path.Combine(Path.GetTempPath() + @"OSFM_", Path.GetRandomFileName() + @"\");

            try
            {
                if (!Directory.Exists(folderPath))
                {
                    Directory.CreateDirectory(folderPath);
                }
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + ex.Message);
                throw new ApplicationException("Mailer.CreateTempfolder: " + Environment.NewLine + ex.Message);
            }
            return folderPath;
        }

        /// <summary>
        /// Deletes the folder with all its contents; a missing folder is ignored, and failures are
        /// only recorded and logged.
        /// </summary>
        public void DeleteTempFolder(string folderPath)
        {
            try
            {
                _logger.Debug("Entering" + MethodBase.GetCurrentMethod()?.Name + "()...");
                if (Directory.Exists(folderPath))
                {
                    Directory.Delete(folderPath, true);
                }
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(MethodBase.GetCurrentMethod()?.Name + "()..." + ex.Message);
            }
        }

        /// <summary>
        /// Removes the shared OSFM_ parent folder. The non-recursive Delete succeeds only when the
        /// folder is already empty, so DeleteTempFolder must first run for each subfolder;
        /// otherwise the IOException is recorded and logged.
        /// </summary>
        public void DeleteTempFolders()
        {
            try
            {
                string tempFolder = Path.GetTempPath() + @"OSFM_\";
                if (Directory.Exists(tempFolder))
                {
                    Directory.Delete(tempFolder);
                }
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Returns the file version stored in this assembly's DLL on disk.
        /// </summary>
        public string DLLVersion()
        {
            return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
        }

        /// <summary>
        /// Stores the database and user, then requires a valid Limilabs license. It returns false
        /// instead of throwing when either argument is null or the license is not valid, leaving
        /// the reason in ErrorDescription.
        /// </summary>
        public bool Init(Database odb, User user)
        {
            try
            {
                _odb = odb ?? throw new Exception("Param odb is null");
                _user = user ?? throw new Exception("Param user is null");

                {
                    // Limilab-Mail-Licence
                    LicenseHelper.GetLicensePath();

                    // The license status is logged, and anything other than Valid aborts
                    // initialization.
                    LicenseStatus status = LicenseHelper.GetLicenseStatus();
                    _logger.Debug($"Entering{MethodBase.GetCurrentMethod()?.Name}()...\nLimilab-Mail-Licence-Status: {status}");
                    if (status != LicenseStatus.Valid)
                    {
                        throw new Exception($"Limilab-Mail-License is not valid: {status}.");
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                return false;
            }
        }

        /// <summary>
        /// Sends a plain-text message from the current account's address through the connection
        /// that is already open. Failures are recorded and logged, not thrown, so callers read
        /// ErrorDescription afterwards.
        /// </summary>
        public void SendTextMail(string recipient, string subject, string text, bool createSendEntry = true)
        {
            try
            {
                if (IsInitialized)
                {
                    var mail = new Mail(_account.EMail, recipient, subject, text);
                    SendMail(mail, createSendEntry);
                }
                else
                    throw new ApplicationException("Mailer.SendTextMail: not initialized!");
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Builds the mail from the given markup and its HTML-decoded form and sends it the same
        /// way as SendTextMail; the connection must already be open.
        /// </summary>
        public void SendHTMLMail(string recipient, string subject, string html, bool createSendEntry = true)
        {
            try
            {
                if (IsInitialized)
                {
                    var mail = new Mail(_account.EMail, recipient, subject, html, HttpUtility.HtmlDecode(html));
                    SendMail(mail, createSendEntry);
                }
                else
                    throw new ApplicationException("Mailer.SendHTMLMail: not IsInitalized!");
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Uses a document file as the body; ConvertToLimiMail picks how to load it from the file's
        /// extension.
        /// </summary>
        public void SendWordHTML(string recipient, string subject, string filePath, bool createSendEntry = true)
        {
            try
            {
                if (IsInitialized)
                {
                    var mail = new Mail(_account.EMail, recipient, subject, filePath, BodyType.HTML);
                    SendMail(mail, createSendEntry);
                }
                else
                    throw new ApplicationException("Mailer.SendWordHTML: not initialized!");
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Runs the whole sequence for one account as a connection test: Init, connect, send a
        /// fixed HTML message whose subject starts with the current date and time in yyyy-MM-dd
        /// HH:mm form, then close. Send failures are caught inside SendHTMLMail, so only setup and
        /// connection errors reach the warning message box.
        /// </summary>
        public void SendTestMail(Setting.Account account, string recipient)
        {
            try
            {
                Init(account.Odb, account.User);
                // Init does not choose an account, and SendHTMLMail takes its sender address from
                // _account, so it is set here directly.
                _account = account;
                this.OpenSmtpConnection(account);
                this.SendHTMLMail(recipient, DateTime.Now.ToString("yyyy-MM-dd HH:mm ") + "braraVio HTML-E-Mails", "<HTML><BODY><H2>Testnachricht gesendet...</H2></BODY></HTML>", true);
                this.CloseSmtpConnection();
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                MessageBox.Show(ex.Message, Setting.GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        #endregion public methods

        #region private methods

        /// <summary>
        /// Gives the account, SMTP client and builder non-null defaults and clears the error and
        /// log properties.
        /// </summary>
        private void InitializeGlobalVariables()
        {
            _account = new Setting.Account();
            _smtpServer = new Smtp();
            _mailBuilder = new MailBuilder();
            ErrorDescription = string.Empty;
            ErrorNumber = 0;
            SMTPLog = string.Empty;
        }

        /// <summary>
        /// Public entry for callers that build a Mail object themselves; it requests a send entry
        /// because SendMail's flag defaults to true.
        /// </summary>
        public Limilabs.Client.SMTP.ISendMessageResult? SendMailFromObject(Mail mail)
        {
            return SendMail(mail);
        }

        /// <summary>
        /// Converts, sends and records one message. Returns the library's send result, or null when
        /// conversion or sending failed; the error is then found only in ErrorDescription and
        /// ErrorNumber.
        /// </summary>
        private Limilabs.Client.SMTP.ISendMessageResult? SendMail(Mail mail, bool createSendEntry = true)
        {
            Limilabs.Client.SMTP.ISendMessageResult? retVal = null;
            try
            {
                IMail limiMail = this.ConvertToLimiMail(mail);
                // The converted message is stored on the Mail before sending, so CreateSendEntry
                // can save its text even when SendMessage fails.
                mail.LimiMail = limiMail;
                // If sending throws, the mail's log stays unset, yet the send entry is
                // still written in the finally block with the error text.
                retVal = _smtpServer.SendMessage(limiMail);
                // The joined server replies go both into SMTPLog and onto the mail, where
                // CreateSendEntry writes them to SMTPLogFull.
                SMTPLog = GetSendMessageResultAllResponses(retVal.AllResponses);
                mail.SMTPLogFull = SMTPLog;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
            finally
            {
                if (createSendEntry)
                {
                    CreateSendEntry(mail);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Fills the shared builder from a Mail and creates the Limilabs message. Addresses are
        /// added to whatever the builder already holds, so CreateNewMail must come first for each
        /// message. Every recipient, CC and BCC address also serves as its display name, and null
        /// CC or BCC entries are skipped. Errors are recorded, logged and rethrown unchanged.
        /// </summary>
        public IMail ConvertToLimiMail(Mail mail)
        {
            try
            {
                _mailBuilder.From.Add(new Limilabs.Mail.Headers.MailBox(mail.Sender));
                foreach (string s in mail.Recipients)
                {
                    _mailBuilder.To.Add(new Limilabs.Mail.Headers.MailBox(s, s));
                }
                if (mail.CCs != null)
                {
                    foreach (string cc in mail.CCs)
                    {
                        if (cc != null)
                            _mailBuilder.Cc.Add(new Limilabs.Mail.Headers.MailBox(cc, cc));
                    }
                }
                if (mail.BCCs != null)
                {
                    foreach (string bcc in mail.BCCs)
                    {
                        if (bcc != null)
                            _mailBuilder.Bcc.Add(new Limilabs.Mail.Headers.MailBox(bcc, bcc));
                    }
                }
                _mailBuilder.Subject = mail.Subject;

                // The send type picks the body source: HTML markup with embedded images, plain
                // text, or a document file.
                switch (mail.SendType)
                {
                    case Setting.GlobalConst.SendTypes.HTML:
                        //PROBLEM may be: if HTML is send without the plain text, then strange results appear
                        //POSSIBLE SOLUTION: if there is no plain text, then build it from the HTML...
                        //                   this way, the Limilabs component creates a nice text
                        //                   of the HTML-part
                        if (string.IsNullOrEmpty(mail.BodyText))
                        {
                            _mailBuilder.CreatePlainTextAutomatically = true;
                        }
                        else
                        {
                            _mailBuilder.CreatePlainTextAutomatically = false;
                            _mailBuilder.Text = mail.BodyText;
                        }

                        //embed the images and send the content id with it
                        foreach (Attachment attachment in mail.EmbeddedAttachments)
                        {
                            // Each embedded image is added as a visual under the attachment's
                            // ContentID before the HTML is loaded.
                            _mailBuilder.AddVisual(attachment.FilePath).ContentId = attachment.ContentID;
                        }

                        _mailBuilder.LoadHtml(mail.BodyHtmlText);
                        break;

                    case Setting.GlobalConst.SendTypes.TEXT:
                        // A newline is appended to the plain-text body.
                        _mailBuilder.Text = mail.BodyText + Environment.NewLine;
                        break;

                    case Setting.GlobalConst.SendTypes.WORD_HTML:
                        if (File.Exists(mail.BodyFilePath))
                        {
                            // The extension is lower-cased, so .HTM and .htm are handled alike.
                            string fileExt = Path.GetExtension(mail.BodyFilePath).ToLower();
                            switch (fileExt)
                            {
                                case ".htm":
                                case ".html":
                                    // The parser adds each referenced local image to this same
                                    // builder and returns the markup with those src attributes
                                    // rewritten to cid: references.
                                    var htmlParser = new WordHTMLDocumentParser();
                                    var html = htmlParser.ParseWordHTMLDocument(mail.BodyFilePath, _mailBuilder);
                                    _mailBuilder.LoadHtml(html);
                                    break;

                                case ".mht":
                                case ".mhtml":
                                    // For MHT files the file path itself is handed to LoadHtml.
                                    _mailBuilder.LoadHtml(mail.BodyFilePath);
                                    break;

                                default:
                                    // Any other extension is read as plain text in the system's
                                    // default encoding.
                                    _mailBuilder.Text = ReadFile(mail.BodyFilePath);
                                    break;
                            }
                        }
                        else
                            throw new FileNotFoundException("Mailer.BuildMail: Die angegebene Datei '" + mail.BodyFilePath + "' konnte nicht gefunden werden.");
                        break;
                }
                // Create builds the message from everything added to the builder so far.
                return _mailBuilder.Create();
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Reads the whole file with Encoding.Default; a missing file or a read error is rethrown
        /// as an ApplicationException naming this method.
        /// </summary>
        private string ReadFile(string filePath)
        {
            try
            {
                if (File.Exists(filePath))
                    return File.ReadAllText(filePath, Encoding.Default);
                else
                    throw new FileNotFoundException("Mailer.BuildMail: Die angegebene Datei '" + filePath + "' konnte nicht gefunden werden.");
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw new ApplicationException("Mailer.ReadFile: " + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>
        /// Inserts one row into the send-log table if the database has that table. Returns false
        /// only when Init has not run; insert errors are recorded and logged, and the method still
        /// returns true.
        /// </summary>
        private bool CreateSendEntry(Mail mail)
        {
            if (!IsInitialized)
                return false;

            try
            {
                // current request for address
                object cpnAddress = _odb.Parser.CreateRequest("PostAnschrift()", OrgDbCreateRequestEnum.InteropCreateRequest).Evaluate();
                // Four parser expressions are evaluated against the database's current context;
                // their results fill the address, contact and both key fields below.
                object cpnContact = _odb.Parser.CreateRequest("NamePerson()", OrgDbCreateRequestEnum.InteropCreateRequest).Evaluate();
                object cpnAddressKey = _odb.Parser.CreateRequest("Adressen->ID", OrgDbCreateRequestEnum.InteropCreateRequest).Evaluate();
                object cpnContactKey = _odb.Parser.CreateRequest("Ansprechpartner->ID", OrgDbCreateRequestEnum.InteropCreateRequest).Evaluate();

                // Without the send-entry table nothing is written and no error is raised.
                if (_odb.Tables.IsItem(Setting.GlobalConst.SendEntryTableName))
                {
                    Table table = _odb.Tables[Setting.GlobalConst.SendEntryTableName];
                    // The record is reset to the table's DefaultRecord before the fields below are
                    // filled.
                    table.Record = table.DefaultRecord;

                    table.Fields["Absender"].Value = mail.Sender;
                    table.Fields["Empfaenger"].Value = string.Join(";", mail.Recipients.ToArray());
                    table.Fields["Betreff"].Value = mail.Subject;
                    // Success depends only on ErrorDescription being empty, so any error recorded
                    // since the last CreateNewMail marks the entry unsuccessful.
                    table.Fields["Erfolgreich"].Value = ErrorDescription.Length == 0;
                    table.Fields["SendeDatum"].Value = DateTime.Now;
                    table.Fields["Benutzer"].Value = _user.Name;
                    table.Fields["Inhalt"].Value = mail.LimiMail?.Text;
                    table.Fields["Fehlerbeschreibung"].Value = ErrorDescription;
                    table.Fields["Adresse"].Value = cpnAddress;
                    table.Fields["Ansprechpartner"].Value = cpnContact;
                    table.Fields["AdressID"].Value = cpnAddressKey;
                    table.Fields["AnsprechpartnerID"].Value = cpnContactKey;
                    table.Fields["Art"].Value = mail.SendTypesText;
                    // SMTPLogFull is optional and is written only when the table has that column.
                    if (table.Fields.IsItem("SMTPLogFull"))
                    {
                        table.Fields["SMTPLogFull"].Value = mail.SMTPLogFull;
                    }

                    table.Insert();
                }
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
            }
            return true;
        }

        /// <summary>
        /// Builds the Account for the source chosen in AccountInfos. A tenant account always passes
        /// false as the custom flag, while a user account passes IsCSTM through.
        /// </summary>
        public Setting.Account GetAccount(AccountInfos accInfo)
        {
            try
            {
                Setting.Account account;

                if (!accInfo.IsUserAccount)
                {
                    bool isFromSvr = false;
                    account = new Setting.Account("Tenant", accInfo.OrgDB, accInfo.User, isFromSvr);
                }
                else if (accInfo.IsUserAccount)
                {
                    account = new Setting.Account("User", accInfo.OrgDB, accInfo.User, accInfo.IsCSTM);
                }
                else
                {
                    account = new Setting.Account();
                }
                return account;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw new ApplicationException("Mailer.GetAccount: " + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>
        /// Resolves the account of the database's current user and reports whether it has
        /// validation errors.
        /// </summary>
        public bool AccountHasValidationErrors(Database odb, string userName = "")
        {
            AccountInfos accInfo = this.GetAccountInfos(odb, odb.Users.CurrentUser.Name);
            return this.GetAccount(accInfo).IsValidationError;
        }

        /// <summary>
        /// Chooses the account source from the user's OSFM_AdressSource private property: 1 is the
        /// user's own account, 2 the user's account with IsCSTM set, and 3 or any other value the
        /// tenant account. An empty userName selects the database's current user.
        /// </summary>
        public AccountInfos GetAccountInfos(Database odb, string userName = "")
        {
            User user;
            if (!string.IsNullOrEmpty(userName))
            {
                user = odb.Users[userName];
            }
            else
            {
                user = odb.Users.CurrentUser;
            }

            switch (user.PrivateProperties["OSFM_AdressSource"].Value.ToString())
            {
                case "1":
                    return new AccountInfos { OrgDB = odb, IsUserAccount = true, IsCSTM = false, User = user };

                case "2":
                    return new AccountInfos { OrgDB = odb, IsUserAccount = true, IsCSTM = true, User = user };

                case "3":
                    return new AccountInfos { OrgDB = odb, IsUserAccount = false, IsCSTM = false, User = user };

                default:
                    return new AccountInfos { OrgDB = odb, IsUserAccount = false, IsCSTM = false, User = user };
            }
        }

        /// <summary>
        /// Set 'ErrorDescription' and 'ErrorNumber'
        /// </summary>
        /// <param name="e">Exception</param>
        private void SetErrorProperties(Exception e)
        {
            // Only the latest error is kept; each call overwrites the previous description and
            // number.
            ErrorDescription = e.Message;
            ErrorNumber = e.HResult;
        }

        /// <summary>
        /// Joins the server replies into one string, one reply per line. For the replies 250 OK and
        /// 250 Accepted, the loop builds a leading newline followed by both lines, and the check
        /// below strips that first newline, giving 250 OK, a newline, then 250 Accepted.
        /// </summary>
        private string GetSendMessageResultAllResponses(List<Limilabs.Client.SMTP.SmtpResponse> smtpResponses)
        {
            try
            {
                string retVal = string.Empty;
                foreach (Limilabs.Client.SMTP.SmtpResponse smtpResponse in smtpResponses)
                {
                    retVal += Environment.NewLine + smtpResponse;
                }

                if (retVal.Substring(0, Environment.NewLine.Length) == Environment.NewLine)
                {
                    retVal = retVal.Substring(Environment.NewLine.Length);
                }

                return retVal;
            }
            catch (Exception ex)
            {
                SetErrorProperties(ex);
                _logger.Error(ex);
                throw new ApplicationException("Mailer.GetSendMessageResultAllResponses: " + Environment.NewLine + ex.Message);
            }
        }

        #endregion private methods
    }
}
