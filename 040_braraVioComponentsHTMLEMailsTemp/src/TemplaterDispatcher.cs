/*
 * Lets COM callers open a mail composer from a template, then send or store the result.
 * CreateFromTemplate saves a document object to a temporary .osm file and passes its path to
 * CreateFromTemplatePath. That method checks the "OSFM" license feature, loads the template and
 * works out its subject, display name and mail account. It then opens either the serial-mail quick
 * dialog or a modal MailInspectorDialog. The dialog's send and cancel events go to the two
 * handlers, which use the controller, account, mailer and database fields set during that call,
 * then clear them and unsubscribe.
 */
using System;
using System.Windows;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Policy;
using System.Security.Permissions;
using System.Security;

using log4net;

// Anwendungen
using braraVio.Interop.DbServer;
using braraVio.Components.HTMLEMails;
using braraVio.Components.HTMLEMails.GUI;
using braraVio.Components.HTMLEMails.Setting;

// Mail
using braraVio.Components.HTMLEMails.Templater;


// Schnittstelle für Templater als COM
namespace braraVio.Components.HTMLEMails.Templater
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("E351A81C-DBE8-4AE0-A937-6ED1C1A48AFF")]
    [ComDefaultInterface(typeof(ITemplater))]
    [ComVisible(true)]
    [ProgIdAttribute("braraVio.Components.HTMLEMails.Templater.TemplaterDispatcher")]
    public class TemplaterDispatcher : ITemplater
    {
        private static readonly ILog _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        // Globale Variablen
        private MailController _mailBuilderOSFM;

        /// <summary>
        /// These three fields and the controller are set in CreateFromTemplatePath and read later
        /// by the send and cancel handlers, so they hold the state of one composer at a time.
        /// </summary>
        private Account _account;
        private Mailer _mailer;
        private Database _odb;
        #region Konstruktor

        public TemplaterDispatcher()
        {
            // Arbeitsverzeichnis festlegen
            AppDomain.CurrentDomain.SetupInformation.ApplicationBase = new DirectoryInfo(Assembly.GetExecutingAssembly().Location).FullName;
            AppDomain.CurrentDomain.SetupInformation.PrivateBinPath = new DirectoryInfo(Assembly.GetExecutingAssembly().Location).FullName;
        }
        #endregion
        #region Privat
        /// <summary>
        /// Clears the shared fields once a composer is finished; the handlers can only work again
        /// after CreateFromTemplatePath has set them anew.
        /// </summary>
        void DisposeGlobalVariables()
        {
            _mailBuilderOSFM = null;
            _account = null;
            _mailer = null;
            _odb = null;
        }
        #endregion
        #region öffentliche Schnittstellen

        // Neue E-Mail auf Basis einer E-Mailvorlage erstellen
        public void CreateFromTemplatePath(string templatePath, string table, string field, string recordOid, Database odb)
        {
            _logger.Info("Create new email from path template");
            try
            {
                // Kept in a field because OnComposer_UserMessageSending needs the database later
                // to initialise the mailer for the current user.
                _odb = odb;

                // FeatureCode prüfen
                if (!_odb.get_LicenseHasFeature("OSFM"))
                {
                    // Without the feature the method shows a warning and returns before any
                    // template is loaded.
                    MessageWindow.ShowWarningWindow("Featurecode OSFM fehlt.", "Für diese Funktion benötigen Sie den Feauturecode OSFM. Bitte wenden Sie sich an unseren Vertrieb." + Environment.NewLine + "Bitte kontaktieren Sie dazu unseren Vertrieb unter: vertrieb@vendor.example.");
                    return;
                }

                // Template anhand des Pfades laden
                var template = Common.GetTemplate(templatePath);
                // Path gets the folder and Filename the full path, e.g. C:\T\a.osm gives Path C:\T
                // and Filename C:\T\a.osm.
                template.Path = Path.GetDirectoryName(templatePath);
                template.Filename = templatePath;

                // The subject placeholders are resolved against the database; an empty or
                // whitespace-only result stops the flow with a warning.
                if (string.IsNullOrWhiteSpace(Common.ParseSubject(template.Subject, odb)))
                {
                    MessageWindow.ShowWarningWindow("Es wurde kein Betreff gefunden.", "Ihre Vorlage hat keinen Betreff bzw. es konnte kein Betreff ermittelt werden. Bitte prüfen Sie Ihren Datensatz oder Ihre Vorlage und wiederholen Sie die Aktion.");
                    return;
                }

                #region Template Liste
                try
                {
                    // The extension is lowercased first, so ".TMP" also matches; for such files
                    // the display name comes from the document in the given table field: LinkName
                    // for external documents, PackedFileName for all others.
                    if (Path.GetExtension(templatePath).ToLower() == ".tmp")
                    {
                        var doc = odb.Tables[table].Fields[field].Document;

                        if (doc != null)
                        {
                            template.DisplayName = doc.Type == OrgDbDocTypesEnum.orgDbDocTypeExtern ? doc.LinkName : doc.PackedFileName;
                        }
                    }
                    else
                    {
                        template.DisplayName = Path.GetFileName(templatePath);
                    }
                }
                catch (Exception ex)
                {
                    // Any failure reading the table, field or document falls back to the plain
                    // file name, so the display name is always set.
                    _logger.Warn("Can´t determine template from braraVio", ex);
                    template.DisplayName = Path.GetFileName(templatePath);
                }

                #endregion


                // Mail-Versendung vorbereiten
                _mailer = new Mailer();



                // Verbindungsinformationen ermitteln
                AccountInfos accountInfos = _mailer.GetAccountInfos(odb, odb.Users.CurrentUser.Name);
                // A validation error on the resolved account aborts with a warning before any
                // dialog is shown.
                _account = _mailer.GetAccount(accountInfos);

                // Sofern inkorrekt Information, mit User Kontakt aufnehmen
                if (_account.IsValidationError)
                {
                    // Hinweis ausgeben und verlassen
                    MessageWindow.ShowWarningWindow("Kein E-Mail-Konto gefunden.", "Die Konfiguration der E-Mail-Konten für HTML-E-Mails ist unvollständig. Bitte überprüfen Sie die Einstellungen von HTML-E-Mails.");
                    return;
                }

                // Sofern Serienmailvorlage, wird mit dem Quickdialog der Vorlage fortgefahren
                if (template.IsUsedForSerialMail)
                {
                    // Quickdialog für Serienmails anzeigen
                    var guiDispatcher = new GuiDispatcher();
                    // The serial-mail path ends here; no composer is created and no event handlers
                    // are attached.
                    guiDispatcher.ShowQuickSerialMailDialog(odb, template, _account, table, field);
                    return;
                }

                // Instanz für Vorlagenaufbau schaffen
                _mailBuilderOSFM = new MailController(odb);

                // Composer-Instanz anlegen
                var composerWindow = new MailInspectorDialog(_mailBuilderOSFM.CreateMail(template, true), table, field, recordOid, odb);

                // Events für Versenden und Abbrechen abonnieren
                composerWindow.UserMessageSending += OnComposer_UserMessageSending;
                // Both handlers clear the shared fields and detach themselves from this window,
                // whichever event fires first.
                composerWindow.UserCanceled += OnComposer_UserCanceled;

                // Composer-Instanz anzeigen
                composerWindow.ShowDialog();
            }
            catch (Exception ex)
            {
                // Errors from any step are shown to the user and logged, not passed back to the
                // COM caller.
                MessageWindow.ShowErrorWindow(ex);
                _logger.Error(ex);
            }
        }

        // Neue E-Mail auf Basis einer E-Mailvorlage erstellen
        public void CreateFromTemplate(object document, string table, string field, string recordOid, Database odb)
        {
            _logger.Info("Create new email from document template");

            // The object is cast to Document; only a Document is saved to the temporary file
            // below.
            var doc = document as Document;

            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            FileInfo fi = null;

            try
            {
                // Holen Sie sich eine lokale Datei
                var filename = "./" + Guid.NewGuid().ToString() + ".osm";

                if (doc != null)
                {
                    // The file name is a new GUID with .osm extension, relative to the current
                    // working directory, e.g. ./<guid>.osm.
                    doc.SaveAs(filename, OrgDbDocSaveAsEnum.orgDbDocSaveAsNormal);
                }

                // FileInfo resolves the relative name against the current directory, giving the
                // full path passed on below.
                fi = new FileInfo(filename);

                // When the composer opens, this call returns only after the modal dialog has
                // closed, so the temporary file is still present while it is in use.
                CreateFromTemplatePath(fi.FullName, table, field, recordOid, odb);
            }
            catch (Exception ex)
            {
                MessageWindow.ShowErrorWindow(ex);
                _logger.Error(ex);
            }
            finally
            {
                // The temporary file is deleted whether creation succeeded or failed.
                if (fi != null && File.Exists(fi.FullName))
                {
                    File.Delete(fi.FullName);
                }
            }
        }

        /// <summary>
        /// On cancel, the current draft is still written to the database, then the shared state is
        /// cleared and the handlers are detached.
        /// </summary>
        public void OnComposer_UserCanceled(object sender, InspectorEventArgs e)
        {
            // Mail temporär speichern
            try
            {
                // Must run before DisposeGlobalVariables, which sets the controller used here to
                // null.
                _mailBuilderOSFM.PutMailIntoDb(e.EMail, e.Table, e.Field, e.RecOid);

                // Instanzen freigeben
                DisposeGlobalVariables();

                var window = (MailInspectorDialog)sender;

                if (window != null)
                {
                    // Event wieder freigeben
                    window.UserMessageSending -= OnComposer_UserMessageSending;
                    window.UserCanceled -= OnComposer_UserCanceled;
                }

            }
            catch (Exception ex)
            {
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Sends in order: add the template images, initialise the mailer, open SMTP, add the file
        /// attachments, send, then store the mail in the database.
        /// </summary>
        private void OnComposer_UserMessageSending(object sender, InspectorEventArgs e)
        {
            // Versenden
            try
            {
                // ImageAttachmentList um die Pfade des E-Mailtempaltes ergänzen
                _mailBuilderOSFM.AttachImagesToMail(e.EMail, e.EMail.TemplatePath);

                // mailer-Instanz
                _mailer.Init(_odb, _odb.Users.CurrentUser);

                // Uses the account resolved when the composer was opened, not one looked up again.
                _mailer.OpenSmtpConnection(_account);

                // AttachmentList mit Dateien füllen.
                foreach (Attachment attachment in e.EMail.Attachments)
                {
                    // Each attachment's file path is handed to the mailer before
                    // SendMailFromObject is called.
                    _mailer.AddAttachment(attachment.FilePath);
                }

                // Versenden
                _mailer.SendMailFromObject(e.EMail);

                // Runs only when sending did not throw; on failure the catch skips storing the
                // mail.
                _mailBuilderOSFM.PutMailIntoDb(e.EMail, e.Table, e.Field, e.RecOid);
            }

            catch (Exception ex)
            {
                MessageWindow.ShowErrorWindow(ex);
                _logger.Error(ex);
            }
            finally
            {
                // SMTP-Verbindung schließen
                _mailer.CloseSmtpConnection();

                // Instanzen freigeben
                DisposeGlobalVariables();

                // Cleanup in finally runs on success and failure alike: the connection is closed,
                // the fields cleared and the window's events detached.
                var window = (MailInspectorDialog)sender;

                if (window != null)
                {
                    // Event wieder freigeben
                    window.UserMessageSending -= OnComposer_UserMessageSending;
                    window.UserCanceled -= OnComposer_UserCanceled;
                }
            }
        }

        #endregion




    }
}
