/*
 * Fills a Mail from a Template, using the database passed to the constructor for every lookup.
 * BuildMail parses the template body first but writes it last. In between it resolves recipients,
 * CCs and BCCs through MailController.GetMailAddresses, takes the sender from the current database
 * user's account, parses the subject and collects the attachments. Attachments are either document
 * fields saved to temp files or file paths, with relative paths resolved in the template's "Bilder
 * und Anhänge" folder. AttachImagesToMail is a separate step that works on the BodyHtmlText that
 * BuildMail writes for HTML templates. It turns local image sources into cid references backed by
 * embedded attachments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using braraVio.Components.HTMLEMails.Setting;
using braraVio.Interop.DbServer;
using System.IO;
using System.Diagnostics.CodeAnalysis;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace braraVio.Components.HTMLEMails
{
    /// <summary>
    /// Holds one database and reads from it to build a mail.
    /// </summary>
    class MailParser
    {
        #region FIELDS
        /// <summary>
        /// Database that every body, recipient, subject, signature and account lookup is parsed
        /// against. BuildMail also passes it to AddMailAttachments as the document source.
        /// </summary>
        private readonly Database _database;
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        #endregion

        #region CTOR
        public MailParser(Database db)
        {
            _database = db;
            // The constructor reads FileName for this log line, so a null database throws here
            // instead of later.
            _logger.DebugFormat("ODB {0}", _database.FileName);
        }
        #endregion

        /// <summary>
        /// Adds the supplied recipients to this mail.
        /// </summary>
        /// <param name="mail"></param>
        /// <param name="template">Template which is to be parsed</param>
        [SuppressMessage("Usage", "CA2200:Erneut ausgelöste Ausnahmen beibehalten")]
        public void BuildMail(Template template, Mail mail, bool createdTempFiles = true)
        {
            // The body is parsed before anything else but is kept in this local until
            // CreateMailBody writes it to the mail at the end.
            var customBody = string.Empty;
            _logger.Info("Populating DB values...");
            customBody += Common.ParseBody(template.Body, _database);

            #region Mail Recipients
            _logger.Info("Adding recipients...");
            
            // Replaces any recipient list already on the mail. Entries that fail to parse as an
            // address are logged and dropped, so the list can end up shorter than the template's
            // list, or empty.
            mail.Recipients = MailController.GetMailAddresses(Common.ParseRecipients(template.Recipients, _database), "Empfänger");


            _logger.Info("Subject, cc and bcc added");

            //current odb user is the default mail account
            braraVio.Components.HTMLEMails.Mailer mailer = new braraVio.Components.HTMLEMails.Mailer();
            // The account is looked up by the name of the database's current user. The template
            // has no influence on the sender.
            AccountInfos accounts = mailer.GetAccountInfos(_database, _database.Users.CurrentUser.Name);
            Setting.Account currentAccount = mailer.GetAccount(accounts);

            // The sender is always that account's EMail, overwriting whatever the mail held
            // before.
            mail.Sender = currentAccount.EMail;
            _logger.DebugFormat("Account: {0}", currentAccount.DisplayName);

            #endregion

            #region Mail Subject
            //set subject
            mail.Subject = Common.ParseSubject(template.Subject, _database);
            #endregion

            #region Add CCs

            _logger.Info("Adding cc / bcc...");
            // CC and BCC lists go through the same parse-and-filter path as the recipients, so
            // invalid entries vanish silently apart from the log.
            mail.CCs = MailController.GetMailAddresses(Common.ParseCcBccLists(template.CCs, _database), "CC");

            #endregion

            #region Add BCCs

            mail.BCCs = MailController.GetMailAddresses(Common.ParseCcBccLists(template.BCCs, _database), "BCC");

            #endregion

            #region Attachments

            // A template with an empty attachment list skips attachment handling entirely. Reading
            // Count on a null list throws instead.
            if (template.Attachments.Count > 0)
            {
                _logger.Info("Adding attachments...");
                AddMailAttachments(template, _database, mail, createdTempFiles);
            }
            #endregion

            #region Create body
            _logger.Info("Creating mail body...");
            // The body is written after the attachments, so a throwing attachment leaves the mail
            // without a body.
            CreateMailBody(template, mail, customBody);
            #endregion
        }

        /// <summary>
        /// Creates the mail body according to the template settings
        /// </summary>
        /// <param name="template"></param>
        /// <param name="mail"></param>
        /// <param name="customBody"></param>
        private void CreateMailBody(Template template, Mail mail, string customBody)
        {
            // Only HTML produces an HTML body. TXT and every other template type produce a text
            // body.
            switch (template.Type)
            {
                case BodyType.HTML:
                    CreateHtmlMailBody(customBody, template, mail);
                    break;
                case BodyType.TXT:
                    CreateTextMailBody(customBody, template, mail);
                    break;
                // Any type other than HTML or TXT falls back to text, and CreateTextMailBody then
                // resets the mail's BodyType to TXT.
                default:
                    CreateTextMailBody(customBody, template, mail);
                    break;
            }

            _logger.InfoFormat("{0}-body created", template.Type);
        }

        /// <summary>
        /// Builds a txt mail body
        /// </summary>
        /// <param name="customBody"></param>
        /// <param name="template"></param>
        /// <param name="mail"></param>
        private void CreateTextMailBody(string customBody, Template template, Mail mail)
        {
            // Forces BodyType to TXT even if the caller set something else, which keeps BodyType
            // consistent with the body actually built.
            mail.BodyType = BodyType.TXT;
            var parsedSignature = Common.ParseSignature(template.Signature, _database);

            // Appends to the existing BodyText instead of replacing it. With an empty BodyText, a
            // body of "Hello" and a signature of "Regards", the result is "Hello",
            // Environment.NewLine, "Regards".
            mail.BodyText = mail.BodyText + customBody + Environment.NewLine + parsedSignature;

            _logger.Info("Text mail body successfully set");
        }

        /// <summary>
        /// Builds a html mail body
        /// </summary>
        /// <param name="customBody"></param>
        /// <param name="template"></param>
        /// <param name="mail"></param>
        private void CreateHtmlMailBody(string customBody, Template template, Mail mail)
        {
            // The HTML path overwrites BodyHtmlText instead of appending, unlike the text path.
            mail.BodyType = BodyType.HTML;
            
            // Each Environment.NewLine is first reduced to a single "\n" so the next step produces
            // one break per line. For example, "A\r\nB" becomes "A\nB" and then "A<BR/>B", without
            // a stray "\r".
            customBody = customBody.Replace(Environment.NewLine, "\n");
            customBody = customBody.Replace("\n", "<BR/>");

            // The signature is inserted as parsed, without the newline-to-break conversion applied
            // to the body.
            var parsedSignature = Common.ParseSignature(template.Signature, _database);

            mail.BodyHtmlText = customBody + "<P/>" + parsedSignature;
            _logger.Info("Html mail body created");
        }

        /// <summary>
        /// Adds inline pics to a html mail. Overwrites only the Template path for adding the images.
        /// </summary>
        /// <param name="mail"></param>
        /// <param name="_templatePath">path of the ressource folder</param>
        /// <returns></returns>
        public Mail AttachImagesToMail(Mail mail, string _templatePath)
        {
            //remove the full path of the parser output for checking the related pictures in the html code
            //check the body for images
            var pictures = new List<string>();
            // Removes every character except ASCII letters, digits and dots from file names used
            // in Content-IDs. For example, "my logo 1.png" becomes "mylogo1.png".
            var rgx = new Regex("[^a-zA-Z0-9.]");

            //skip sources that start with cid:, http://, https:// or data:image/
            foreach (Match match in Regex.Matches(mail.BodyHtmlText, @"<img.+?src=[""'](?!cid:|http:\/\/|https:\/\/|data:image\/)(.+?)[""'].+?>", RegexOptions.IgnoreCase | RegexOptions.Multiline))
            {
                // Group 1 holds the raw src value exactly as written in the tag.
                pictures.Add(match.Groups[1].Value);
            }

            //remove duplicates
            pictures = pictures.Distinct().ToList();

            // Each relative entry is rewritten in place. The list keeps its length, so every
            // picture is checked again in the next loop.
            for (var i = pictures.Count - 1; i >= 0; i--)
            {
                // Rooted paths are used as they are. Relative ones are resolved in the template
                // path's "Bilder und Anhänge" folder. For example, template path "C:\T" with src
                // "logo.png" gives "C:\T\Bilder und Anhänge\logo.png".
                if (!Path.IsPathRooted(pictures[i]))
                {
	                // Only double-quoted src attributes are rewritten here. The body must contain
	                // the full path so that the later Replace of that path with a cid reference
	                // finds it.
	                mail.BodyHtmlText = mail.BodyHtmlText.Replace("src=\"" + pictures[i] + "\"", "src=\"" + Path.Combine(_templatePath, @"Bilder und Anhänge", pictures[i]) + "\"");
                    pictures[i] = Path.Combine(_templatePath, @"Bilder und Anhänge", pictures[i]);
                }
            }

            // Because duplicates were removed, each distinct path is attached once, and a single
            // Replace updates every place it appears.
            foreach (string pic in pictures)
            {
                // A missing file is not embedded. Its src keeps the resolved file path, and the
                // loop continues after the warning.
                if (File.Exists(pic))
                {
                    //Attachment Content-ID for displaying the pics inline
                    var embeddedAttachment = new Attachment(pic);
                    // A fresh GUID makes each Content-ID unique, even when two pictures share a
                    // cleaned file name. For example, "Org" + "logo.png" + "@" + the GUID.
                    Guid guid = Guid.NewGuid();
                    string fileName = Path.GetFileName(pic);
                    fileName = rgx.Replace(fileName, "");
                    embeddedAttachment.ContentID = "Org" + fileName + "@" + guid;

                    //set the "src" attrib. properly in order to load the images inline when the body text is set
                    mail.BodyHtmlText = mail.BodyHtmlText.Replace(pic, "cid:" + embeddedAttachment.ContentID);

                    // Embedded attachments are added to the mail's existing list and not cleared
                    // first, so every call adds its own set.
                    mail.EmbeddedAttachments.Add(embeddedAttachment);
                }
                else
                {
                    _logger.WarnFormat("Picture {0} not found", pic);
                    // The message box blocks until the user closes it. The method then moves on to
                    // the next picture.
                    MessageBox.Show(string.Format("Das Bild {0} konnte nicht gefunden werden.", pic), Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
            }

            // The same mail instance is returned after being changed in place.
            _logger.Info("Pics added");
            return mail;
        }

        /// <summary>
        /// Adds recipients to the mail object
        /// </summary>
        /// <param name="mail"></param>
        private void AddMailRecipients(Template template, Mail mail)
        {
            // Adds the parsed entries as they are, without the address parsing and filtering that
            // BuildMail applies to recipients.
            var to = Common.ParseRecipients(template.Recipients, _database);
            foreach (string str in to)
            {
                _logger.DebugFormat("Recipient {0} added", str);

                mail.Recipients.Add(str);
            }
            _logger.InfoFormat("Added {0} recipient(s)", to.Count);
        }

        /// <summary>
        /// Adds CC´s to the mail object
        /// </summary>
        /// <param name="mail"></param>
        private void AddMailCCs(Template template, Mail mail)
        {
            // The CC entries are parsed against the database and added as they are, without any
            // address validation.
            var ccs = Common.ParseCcBccLists(template.CCs, _database);
            foreach (var str in ccs)
            {
                _logger.DebugFormat("CC {0} added", str);
                

                mail.Recipients.Add(str);
            }
            _logger.InfoFormat("Added {0} cc(s)", ccs.Count);
        }

        /// <summary>
        /// Adds the template's attachments to the mail object. Files of type document are saved from odb to temp destination
        /// </summary>
        /// <param name="template">template containing the attachments</param>
        /// <param name="odb">the odb from which the document is coming</param>
        /// <param name="mail"></param>
        private void AddMailAttachments(Template template, Database odb, Mail mail, bool createdTempFiles = true)
        {
            // Set in each path-resolution branch below before use, so a value from an earlier item
            // is never reused.
            var fileName = string.Empty;
            //odf has to be used since the parser after expanding and basic settings we get expanded fields if variables are not set
            Database parserOdb = odb.NewSession(OrgDbNewSessionEnum.OrgDbNewSessionParserPurpose);

            // Each entry takes one of three forms. "%%%expression;id%%%" is a document field of a
            // record found by ID. "%%expression%%" is a document field of the active record.
            // Anything else is a file path.
            foreach (var item in template.Attachments)
            {
                // Stays null unless a document was resolved and given a temp path. That null is
                // checked when choosing the final file name.
                string tmpDocPath = null;

                //Check if we have a DOC file
                if (!string.IsNullOrEmpty(item))
                {
                    // The triple-percent form needs a ';' between the expression and the ID.
                    // Without one, Split(';')[1] throws IndexOutOfRangeException.
                    if (item.StartsWith("%%%") && item.EndsWith("%%%"))
                    {
                        var docpath = item.Replace("%%%", string.Empty);
                        //first get the cut ID(se()/Doc()/%Fld) and then the Pk(Addr[or(ID(...))];)
                        var expression = docpath.Split(';')[0];
                        var pk = docpath.Split(';')[1];
                        // For example, "%%%Addr->Doc;123%%%" gives expression "Addr->Doc", ID
                        // "123" and table name "Addr", which is everything before the first '-' or
                        // '>'.
                        var tableName = docpath.Split('-', '>')[0];

                        // A missing table, a missing "ID" index or an invalid expression ends this
                        // block with no message. The item is then skipped at the final check.
                        if (parserOdb.Tables.IsItem(tableName))
                        {
                            var table = parserOdb.Tables[tableName];
                            if (table.Indexes.IsItem("ID"))
                            {
                                // A record that cannot be found by the ID shows a message and
                                // skips the item.
                                if (table.FindOid(pk, OrgDbNavEnum.OrgDbNavFolderDataSet))
                                {
                                    if (parserOdb.Parser.CheckExpression(expression, out var _) >= 0)
                                    {
                                        //get the document object
                                        var evRequest = parserOdb.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.OrgDbCreateRequestFieldEvaluation);
                                        // If the evaluation does not return a Document, the field
                                        // is treated as empty and the item is skipped.
                                        if (evRequest.Evaluate() is not Document dok)
                                        {
                                            //document field is empty
                                            _logger.WarnFormat("Doc ID{0} - {1} not found", expression, pk);
                                            MessageBox.Show("Das Dokument im Dokumentenfeld:" + Environment.NewLine + "\"" + expression + "\"" + Environment.NewLine + "mit der Datansatz ID:" + Environment.NewLine + "\"" + pk + "\"" + Environment.NewLine + "ist nicht vorhanden." + Environment.NewLine + "Die Bearbeitung dieses Feldes wird übersprungen.", Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                            continue;
                                        }

                                        // URL documents and documents open in another session
                                        // cannot be saved here, so they are skipped with a
                                        // message.
                                        if (dok.IsUrl || dok.IsOpenInOtherSession)
                                        {
                                            _logger.WarnFormat("Doc ID{0} - {1} open in another session", expression, pk);
                                            MessageBox.Show("Das Dokument  mit der ID:" + Environment.NewLine + "\"" + pk + "\"" + Environment.NewLine + "im Dokumentenfeld:" + Environment.NewLine + "\"" + expression + "\"" + Environment.NewLine + "beinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet." + Environment.NewLine + "Die Bearbeitung dieses Feldes wird übersprungen.", Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                            continue;
                                        }

                                        if (dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeOleObject || dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeEmbedded)
                                        {
                                            if (table.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
                                            {
                                                // The table's default-file-name expression, if
                                                // valid, names the temp file; otherwise the
                                                // expression text without '>' is used. Characters
                                                // not valid in a file name are replaced; the name is
                                                // joined to the extension as is, so a value that
                                                // already has an extension gets two.
                                                var customNamePrqString = table.Properties["OrgDataLinkedDocDefaultFilePrq"].Value.ToString();
                                                if (parserOdb.Parser.CheckExpression(customNamePrqString, out var _) >= 0)
                                                {
                                                    var customName = parserOdb.Parser.CreateRequest(customNamePrqString, OrgDbCreateRequestEnum.OrgDbCreateRequestFieldEvaluation).Evaluate();
                                                    tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), string.Join("_", Convert.ToString(customName).Split(System.IO.Path.GetInvalidFileNameChars())) + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                                }
                                                else
                                                {
                                                    // The fallback name is the expression without '>',
                                                    // followed by the save-as suffix. For example,
                                                    // "Addr->Doc" becomes "Addr-Doc".
                                                    tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), expression.Replace(">", string.Empty) + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                                }
                                            }
                                            else
                                            {
                                                tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), expression.Replace(">", string.Empty) + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                            }

                                            // When createdTempFiles is false, the temp path is
                                            // still computed and passed on as the attachment's
                                            // file name, but nothing is written to it.
                                            if (createdTempFiles)
                                            {
                                                dok.SaveAs(tmpDocPath);
                                            }

                                        }
                                        else if (dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeLink)
                                        {
                                            // Linked documents keep only the file name of the link
                                            // target. Two links with the same name map to the same
                                            // temp path.
                                            var fInfo = new FileInfo(dok.LinkName);
                                            tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), fInfo.Name);

                                            if (createdTempFiles)
                                            {
                                                dok.SaveAs(tmpDocPath);
                                            }

                                        }
                                    }
                                }
                                else
                                {
                                    //document field is empty
                                    _logger.WarnFormat("Doc ID{0} - {1} not found", expression, pk);
                                    MessageBox.Show("Das Dokument mit der ID:" + Environment.NewLine + "\"" + pk + "\"" + Environment.NewLine + "im Dokumentenfeld:" + Environment.NewLine + "\"" + expression + "\"" + Environment.NewLine + "konnte nicht gefunden werden." + Environment.NewLine + "Die Bearbeitung dieses Feldes wird übersprungen.", Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                    continue;
                                }
                            }
                        }
                    }

                    //neues Format 
                    if (item.StartsWith("%%") && item.EndsWith("%%"))
                    {
                        // For example, "%%Addr->Doc%%" becomes "Addr->Doc". The expression is
                        // evaluated against odb, not the separate parser session, so it refers to
                        // the current record.
                        var docpath = item.Replace("%%", string.Empty);

                        //Format Processing Core.DocField == Docpath und PK
                        if (odb.Parser.CheckExpression(docpath, out var _) >= 0)
                        {

                            //get the document object
                            var evRequest = odb.Parser.CreateRequest(docpath, OrgDbCreateRequestEnum.OrgDbCreateRequestFieldEvaluation);
                            if (evRequest.Evaluate() is not Document dok)
                            {
                                //document field is empty
                                _logger.WarnFormat("Doc ID{0} not found", docpath);
                                MessageBox.Show("Das Dokument im Dokumentenfeld: " + Environment.NewLine + "\"" + docpath + "\"" + Environment.NewLine + "des aktiven Datensatzes ist nicht vorhanden." + Environment.NewLine + "Die Bearbeitung dieses Feldes wird übersprungen.", Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                continue;
                            }

                            if (dok.IsUrl || dok.IsOpenInOtherSession)
                            {
                                _logger.WarnFormat("Doc ID{0} open in another session", docpath);
                                MessageBox.Show("Das Dokument im Dokumentenfeld: " + Environment.NewLine + "\"" + docpath + "\"" + Environment.NewLine + "beinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet." + Environment.NewLine + "Die Bearbeitung dieses Feldes wird übersprungen.", Setting.GlobalConst.TitlePrefix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                continue;
                            }

                            if (dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeOleObject || dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeEmbedded)
                            {
                                var tblName = docpath.Split('-', '>')[0];
                                // The table is looked up by its name part without an existence
                                // check, unlike the triple-percent form.
                                var table = odb.Tables[tblName];
                                if (table.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
                                {
                                    var customNamePrqString = table.Properties["OrgDataLinkedDocDefaultFilePrq"].Value.ToString();
                                    if (parserOdb.Parser.CheckExpression(customNamePrqString, out var _) >= 0)
                                    {
                                        // Unlike the triple-percent form, the evaluated name loses
                                        // its directory and extension before the suffix is added.
                                        // Invalid characters are not replaced. For example,
                                        // "offer.pdf" becomes "offer" plus the suffix. A null
                                        // evaluation result throws NullReferenceException.
                                        var customName = System.IO.Path.GetFileNameWithoutExtension(parserOdb.Parser.CreateRequest(customNamePrqString, OrgDbCreateRequestEnum.OrgDbCreateRequestFieldEvaluation).Evaluate().ToString());
                                        tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), customName + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                    }
                                    else
                                    {
                                        tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), docpath.Replace(">", string.Empty) + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                    }
                                }
                                else
                                {
                                    tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), docpath.Replace(">", string.Empty) + dok[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]);
                                }

                                if (createdTempFiles)
                                {
                                    dok.SaveAs(tmpDocPath);
                                }
                            }
                            else if (dok.Type == OrgDbDocTypesEnum.OrgDbDocTypeLink)
                            {
                                var fInfo = new FileInfo(dok.LinkName);
                                tmpDocPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), fInfo.Name);

                                if (createdTempFiles)
                                {
                                    dok.SaveAs(tmpDocPath);
                                }
                            }
                        }
                    }
                }

                // A resolved temp document takes priority over treating the entry as a path.
                if (tmpDocPath != null)
                {
                    fileName = tmpDocPath;
                }
                // A document-field entry that produced no document is skipped.
                else if (item.StartsWith("%%") && item.EndsWith("%%"))
                {
                    // This also covers unresolved triple-percent entries, because they also start
                    // and end with "%%".
                    continue;
                }
                else if (!Path.IsPathRooted(item))
                {
                    // For example, template path "C:\T" and entry "a.pdf" give "C:\T\Bilder und
                    // Anhänge\a.pdf".
                    fileName = Path.Combine(template.Path, @"Bilder und Anhänge", item);
                }
                else
                {
                    fileName = item;
                }

                // Used only to name the file in the log and the error message.
                var file = new FileInfo(fileName);
                try
                {
                    _logger.DebugFormat("Final attachment path: {0}", fileName);
                    var attachment = new Attachment(fileName, item);
                    mail.Attachments.Add(attachment);
                }
                catch (Exception ex)
                {
                    // A failing attachment aborts the request.
                    _logger.FatalFormat("Exception while adding attachment: \"{0}\" - aborting request: {1} ",file.FullName, ex);
                    // Attachments added for earlier items stay on the mail. The original exception
                    // is kept as the inner exception.
                    throw new Exception($"Es ist ein Problem beim Hinzufügen des Anhangs: {file.Name} aufgetreten.", ex);
                }

            }
        }
    }
}
