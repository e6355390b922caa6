/*
 * Fills an Outlook mail item from a Template, resolving template placeholders against the database
 * given to the constructor. BuildMail first captures the mail's current body, then sets subject,
 * CC and BCC, adds recipients, adds file and database-document attachments, and finally rewrites
 * the body as plain text or HTML. In HTML mode, local images referenced by img tags are attached
 * as embedded items and their links become cid: references. Database documents are exported to the
 * temp folder, attached by value and then deleted. Missing documents raise optional warning
 * dialogs, while an error during attaching aborts with an exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using log4net;
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using Exception = System.Exception;
using Table = braraVio.Interop.DbServer.Table;

namespace braraVio.Outlook
{
    internal class MailBuilder
    {
        /// <summary>
        /// Every parse call uses this database, and AddMailAttachments also opens a separate server
        /// session from it to reach linked documents by record ID.
        /// </summary>
        private readonly Database _database;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public MailBuilder(Database db)
        {
            _database = db;
        }

        /// <summary>
        /// displayAttachmentWarnings only governs the dialogs for missing or unusable database
        /// documents; a missing embedded image is reported in AttachImagesToMail regardless of this
        /// flag.
        /// </summary>
        public void BuildMail(Template template, MailItem mail, bool displayAttachmentWarnings = true)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            var customBody = string.Empty;

            //Get body of the mail before modification
            var signature = string.Empty;
            // For any other body format, such as rich text, neither branch matches and the
            // captured text stays empty, so the old body is dropped unless the template supplies a
            // signature.
            if (mail.BodyFormat == OlBodyFormat.olFormatPlain) signature = mail.Body;
            if (mail.BodyFormat == OlBodyFormat.olFormatHTML) signature = mail.HTMLBody;

            if (Log.IsInfoEnabled) Log.Info("Populating DB values...");
            PopulateMailFromDb(template, mail);
            // customBody starts empty, so after this line it holds exactly the parsed template
            // body that CreateMailBody later places before the signature.
            customBody += Common.ParseBody(template.Body, _database);

            if (Log.IsInfoEnabled) Log.Info("Adding recipients...");
            AddMailRecipients(template, mail);

            if (Log.IsInfoEnabled) Log.Info("Adding attachments...");
            // Attachments are added before the body is rewritten; any error while attaching
            // propagates out of BuildMail and the body step is never reached.
            AddMailAttachments(template, mail, _database, displayAttachmentWarnings);

            if (Log.IsInfoEnabled) Log.Info("Creating mail body...");
            // This runs last because it overwrites Body or HTMLBody completely, appending the text
            // captured at the start, and in HTML mode it also embeds the images referenced by the
            // final markup.
            CreateMailBody(template, mail, customBody, signature);
        }


        // Methods


        #region Adding from template

        /// <summary>
        /// Populates the fields of the mail item from the database row
        /// </summary>
        private void PopulateMailFromDb(Template template, MailItem mail)
        {
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");

            // Subject, CC and BCC are overwritten with the parsed template values; anything the
            // mail held in these fields before is replaced.
            mail.Subject = Common.ParseSubject(template.Subject, _database);
            mail.CC = Common.ParseMailCCandBCC(template.CCs, _database);
            mail.BCC = Common.ParseMailCCandBCC(template.BCCs, _database);

            if (Log.IsInfoEnabled) Log.Info("Subject, body, cc and bcc successfully parsed");
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        /// <summary>
        /// Only BodyType.HTML produces an HTML body; TXT and any other value fall back to the
        /// plain-text path.
        /// </summary>
        private void CreateMailBody(Template template, MailItem mail, string customBody, string signature)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            switch (template.Type)
            {
                case BodyType.HTML:
                    CreateHtmlMailBody(customBody, template, mail, signature);
                    break;
                case BodyType.TXT:
                    CreateTextMailBody(customBody, template, mail, signature);
                    break;
                default:
                    CreateTextMailBody(customBody, template, mail, signature);
                    break;
            }

            if (Log.IsInfoEnabled) Log.InfoFormat("{0}-body created", template.Type);
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        private void CreateTextMailBody(string customBody, Template template, MailItem mail, string signatureText)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            // The format is switched to plain before Body is written, so an HTML mail from
            // BuildMail becomes plain text here.
            mail.BodyFormat = OlBodyFormat.olFormatPlain;
            // A non-blank signature from the template wins; otherwise the body captured in
            // BuildMail is appended, so "Hello" plus captured "Regards" gives "Hello", a line
            // break, then "Regards".
            string newSignatureText = Common.ParseSignature(template.Signature, _database);
            if (String.IsNullOrWhiteSpace(newSignatureText))
            {
                // No signature in Template so use the one that was provided
                newSignatureText = signatureText;
            }
            // The existing body is replaced by the template text followed by the signature.
            mail.Body = customBody + Environment.NewLine + newSignatureText;

            if (Log.IsInfoEnabled) Log.InfoFormat("Text mail body successfully set: {0}", mail.Body);
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        private void CreateHtmlMailBody(string customBody, Template template, MailItem mail, string signatureHtml)
        {
            if (Log.IsDebugEnabled) Log.Debug("Enter...");

            // The format is set to HTML first so that the HTMLBody assignment below applies to an
            // HTML mail.
            mail.BodyFormat = OlBodyFormat.olFormatHTML;
            // Line breaks are first folded to a single "\n" so that each one becomes exactly one
            // tag; "a\r\nb" turns into "a\nb" and then into "a<BR/>b", whereas replacing "\n"
            // directly would leave a stray "\r" before each tag.
            customBody = customBody.Replace(Environment.NewLine, "\n");
            customBody = customBody.Replace("\n", "<BR/>");
            string newSignatureHtml = Common.ParseSignature(template.Signature, _database);
            if (String.IsNullOrWhiteSpace(newSignatureHtml))
            {
                // No signature in Template so use the one that was provided
                newSignatureHtml = signatureHtml;
            }
            // Body and signature are joined with no separator, so the captured HTML follows the
            // converted template text directly.
            mail.HTMLBody = customBody + newSignatureHtml;

            if (Log.IsInfoEnabled) Log.InfoFormat("Html mail body created: {0}", mail.HTMLBody);

            // Attachments need to be added after creating the body, very wiered though, since we wanna be
            // certain, we add them on a html body level
            AttachImagesToMail(mail, template);

            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        /// <summary>
        /// Adds all refrenced and embedded images to the mail as embedded attachments and modifys the link to cid:image xy + replaces rootpath to 'path to image'
        /// </summary>
        /// <param name="mail"></param>
        private void AttachImagesToMail(MailItem mail, Template template)
        {
            // Collects the local image sources found in the final HTML; entries are later turned
            // into absolute paths in place.
            var imagePaths = new List<string>();
            // Strips everything except ASCII letters, digits and dots from a file name before it
            // goes into a content ID.
            var explicitAZ09DotRegex = new Regex(@"[^a-zA-Z0-9.]");

            const string pattern = @"<img.+?src=[""'](?!cid:|http://|https://|data:image/)(.+?)[""'].+?>";
            foreach (Match m in Regex.Matches(mail.HTMLBody, pattern, RegexOptions.IgnoreCase | RegexOptions.Multiline))
            {
                imagePaths.Add(m.Groups[1].Value);
            }

            // Duplicates are removed so each image file is attached once; the later Replace calls
            // still update every occurrence in the HTML.
            imagePaths = imagePaths.Distinct().ToList();

            // Relative sources are resolved against the template's "Bilder und Anhänge" folder, so
            // "logo.png" with a template path "C:\T" becomes "C:\T\Bilder und Anhänge\logo.png".
            for (int i = imagePaths.Count - 1; i >= 0; i--)
            {
                if (!Path.IsPathRooted(imagePaths[i]))
                {
                    // Only the double-quoted form src="..." is rewritten in the HTML, and the
                    // rewrite makes the later path-to-cid replacement find the full path.
                    mail.HTMLBody = mail.HTMLBody.Replace($"src=\"{imagePaths[i]}\"",
                        $"src=\"{Path.Combine(template._templatePath, "Bilder und Anhänge", imagePaths[i])}\"");
                    // The list entry is updated as well, so File.Exists and the cid replacement
                    // below use the same absolute path that now stands in the HTML.
                    imagePaths[i] = Path.Combine(template._templatePath, "Bilder und Anhänge", imagePaths[i]);
                }
            }


            // Rooted paths are used as written; each one is either embedded or reported in a
            // dialog.
            foreach (var imagePath in imagePaths)
            {
                if (File.Exists(imagePath))
                {
                    // The attachment is added as an embedded item with a fixed display name; the
                    // link in the HTML still points at the file until the Replace below.
                    Attachment img =
                        mail.Attachments.Add(imagePath, OlAttachmentType.olEmbeddeditem, null, "EVEembededImage");
                    //assign a guid to the image, otherwise there are rendering issues like the image beeing on the top of the mail and not beeing embedded in the location where you placed it.
                    var g = Guid.NewGuid();
                    // For "my logo.png" the content ID becomes "Orgmylogo.png@" followed by a new
                    // GUID, which keeps IDs unique even when two images share a file name.
                    var repval = Path.GetFileName(imagePath);
                    repval = explicitAZ09DotRegex.Replace(repval, "");
                    var contentId = "Org" + repval + "@" + g.ToString();
                    //assign a guid to the image, otherwise there are rendering issues like the image beeing on the top of the mail and not beeing embedded in the location where you placed it.
                    img.PropertyAccessor.SetProperty(
                        "http://schemas.microsoft.com/mapi/proptag/0x3712001E", contentId);
                    // Every occurrence of the full path in the HTML is swapped for "cid:" plus the
                    // content ID set on the attachment, tying each img tag to its embedded image.
                    mail.HTMLBody = mail.HTMLBody.Replace(imagePath, "cid:" + contentId);
                }
                else
                {
                    // A missing image keeps its file path in the HTML, and this dialog appears
                    // even when attachment warnings are turned off.
                    MessageBox.Show(
                        $"Die Datei {imagePath} wurde nicht gefunden und wird nicht hinzugefügt.{Environment.NewLine}Bitte prüfen Sie Ihre Vorlage.",
                        @"Outlook Connector - Eingebettete Bilder hinzufügen");
                }
            }
        }

        /// <summary>
        /// Each parsed address is added as a recipient and resolved one at a time; the result of
        /// Resolve is not checked.
        /// </summary>
        private void AddMailRecipients(Template template, _MailItem mail)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            var recipients = Common.ParseMailAdresses(template.Recipients, _database);
            
            foreach (string recipient in recipients)
            {
                mail.Recipients.Add(recipient).Resolve();
            }

            // The count logged here is the mail's whole recipient list, including any recipients
            // it already had before this call.
            if (Log.IsInfoEnabled) Log.InfoFormat("Added {0} recipient(s)", mail.Recipients.Count);
            if (Log.IsDebugEnabled) Log.Debug("Leaving...");
        }

        /// <summary>
        /// Template attachment entries come in three forms: "%%%fieldexpr;recordId%%%" for a
        /// document in a given record, "%%fieldexpr%%" for a document in the current record, and
        /// plain relative or rooted file paths.
        /// </summary>
        private static void AddMailAttachments(Template template, _MailItem mail, Database odb, bool displayWarnings = true)
        {
            if (Log.IsDebugEnabled) Log.Debug("Entering...");

            // These variables live across loop iterations; tempPath is non-null only while an
            // exported document is waiting to be attached.
            FileInfo attachmentFileInfo = null;
            string tempPath = null;
            string attachmentPath = string.Empty;

            // Record-ID lookups are done in this separate server session, so positioning a table
            // here leaves the state of the builder's database untouched.
            var attachmentDb = odb.NewSession(OrgDbNewSessionEnum.OrgDbNewSessionDBServer);

            // Templateattachments
            foreach (string templateAttachment in template.Attachments)
            {
                // Empty entries are skipped without any warning.
                if (string.IsNullOrEmpty(templateAttachment)) continue;
                //Test if it is a assosiated doc attachment
                //Range Syntax = %%%<Field Expression>%%%
                if (templateAttachment.StartsWith("%%%") && templateAttachment.EndsWith("%%%"))
                {
                    // For "%%%Orders->Doc;123%%%" this yields the field expression "Orders->Doc",
                    // the record ID "123" and the table name "Orders", the text before the first
                    // '-' or '>'.
                    string docLinkString = templateAttachment.Replace("%%%", string.Empty);
                    string linkAttachmentFieldExp = docLinkString.Split(';')[0];
                    string tableDotOid = docLinkString.Split(';')[1];
                    string tableName = docLinkString.Split('-', '>')[0];
                    // If the table is unknown or lacks an "ID" index, nothing is exported; the
                    // entry then falls through and is skipped by the tempPath check below.
                    if (attachmentDb.Tables.IsItem(tableName))
                    {
                        Table linkedDocDataTable = attachmentDb.Tables[tableName];
                        if (linkedDocDataTable.Indexes.IsItem("ID"))
                        {
                            if (linkedDocDataTable.FindOid(tableDotOid))
                            {
                                // A result below zero is what counts as a valid expression here;
                                // for any other result the entry is passed over without a dialog.
                                if (attachmentDb.Parser.CheckExpression(linkAttachmentFieldExp, out _) < 0)
                                {
                                    // FindOid has just been called on the linked table, and only
                                    // then is the field expression evaluated in the session to
                                    // obtain the document.
                                    Document attachmentDoc = (Document)attachmentDb.Parser.CreateRequest(linkAttachmentFieldExp, OrgDbCreateRequestEnum.OrgDbCreateRequestDefault).Evaluate();
                                    if (attachmentDoc == null)
                                    {
                                        if (displayWarnings)
                                        {
                                            MessageBox.Show("Das Dokument im Dokumentenfeld:\n\"" +
                                                            linkAttachmentFieldExp + "\"\nmit der Datansatz ID:\n\"" +
                                                            tableDotOid +
                                                            "\"\nist nicht vorhanden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
                                                "Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
                                                MessageBoxIcon.Warning);
                                        }
                                        continue;
                                    }

                                    // URL documents and documents open in another session are not
                                    // exported; the entry is skipped, with a dialog only if
                                    // warnings are enabled.
                                    if (attachmentDoc.IsUrl || attachmentDoc.IsOpenInOtherSession)
                                    {
                                        if (displayWarnings)
                                        {
                                            MessageBox.Show("Das Dokument  mit der ID:\n\"" + tableDotOid +
                                                            "\"\nim Dokumentenfeld:\n\"" + linkAttachmentFieldExp +
                                                            "\"\nbeinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet.\nDie Bearbeitung dieses Feldes wird übersprungen.",
                                                "Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
                                                MessageBoxIcon.Warning);
                                        }
                                        continue;
                                    }
                                    //get the default filename if one is specified
                                    if (attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeDatabase || attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeOle)
                                    {
                                        // When the table defines a default-file-name expression
                                        // and that expression is valid, it names the exported
                                        // file; otherwise the field expression is used as the
                                        // name.
                                        if (linkedDocDataTable.Properties.IsItem(
                                            "OrgDataLinkedDocDefaultFilePrq"))
                                        {
                                            string exp =
                                                linkedDocDataTable.Properties["OrgDataLinkedDocDefaultFilePrq"].Value
                                                    .ToString();
                                            if (attachmentDb.Parser.CheckExpression(exp, out _) < 0)
                                            {
                                                var fileRequest = attachmentDb.Parser.CreateRequest(exp,
                                                    OrgDbCreateRequestEnum.OrgDbCreateRequestDefault);
                                                var docname = fileRequest.Evaluate();
                                                // The document is saved under the temp folder with
                                                // the default name from the table property (characters
                                                // not valid in a file name replaced), or else with the
                                                // field expression minus '>' characters, plus the
                                                // document's default extension.
                                                tempPath = Path.Combine(Path.GetTempPath(),
                                                    Convert.ToString(docname).ReplaceInvalidPathChars('_') + attachmentDoc.get_DefaultExtension());
                                            }
                                            else
                                            {
                                                // The fallback name is the field expression without
                                                // '>' characters plus the document's default
                                                // extension, so "Orders->Doc" becomes "Orders-Doc"
                                                // followed by that extension.
                                                tempPath = Path.Combine(Path.GetTempPath(),
                                                    linkAttachmentFieldExp.Replace(">", string.Empty) +
                                                    attachmentDoc.get_DefaultExtension());
                                            }
                                        }
                                        else
                                        {
                                            tempPath = Path.Combine(Path.GetTempPath(),
                                                linkAttachmentFieldExp.Replace(">", string.Empty) +
                                                attachmentDoc.get_DefaultExtension());
                                        }

                                        // Save the linked doc into the temp folder
                                        attachmentDoc.SaveAs(tempPath);
                                    }
                                    else if (attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeLink)
                                    {
                                        // Linked documents keep the file name of their link
                                        // target, so two entries that point to files with the same
                                        // name map to the same temp path.
                                        FileInfo fileInfo = new FileInfo(attachmentDoc.LinkName);

                                        // Give the file the name of the linked file
                                        tempPath = Path.Combine(Path.GetTempPath(), fileInfo.Name);

                                        // Save the linked doc into the temp folder
                                        attachmentDoc.SaveAs(tempPath);
                                    }
                                }
                            }
                            else
                            {
                                if (displayWarnings)
                                {
                                    // Reached when no record with the given ID exists in the
                                    // linked table.
                                    MessageBox.Show("Das Dokument mit der ID:\n\"" + tableDotOid +
                                                    "\"\nim Dokumentenfeld:\n\"" + linkAttachmentFieldExp +
                                                    "\"\nkonnte nicht gefunden werden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
                                        "Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning);
                                }
                                continue;
                            }
                        }
                    }
                }

                //Assoziiertes Doc aus DB im Kontext des Templates (aktueller Datensatz)
                //Range Syntax = %%<Field Expression>%%
                if (templateAttachment.StartsWith("%%") && templateAttachment.EndsWith("%%"))
                {
                    // A "%%%...%%%" entry also passes the test above; removing every "%%" pair
                    // turns "%%%A;1%%%" into "%A;1%", while "%%Orders->Doc%%" becomes
                    // "Orders->Doc".
                    var linkDocFieldexpression = templateAttachment.Replace("%%", string.Empty);

                    // This branch evaluates against the builder's own database rather than the
                    // separate session, so the document comes from the record that database
                    // currently holds.
                    if (odb.Parser.CheckExpression(linkDocFieldexpression, out _) < 0)
                    {
                        var attachmentDoc = (Document)odb.Parser.CreateRequest(linkDocFieldexpression, OrgDbCreateRequestEnum.OrgDbCreateRequestDefault).Evaluate();
                        if (attachmentDoc == null)
                        {
                            if (displayWarnings)
                            {
                                MessageBox.Show("Das Dokument im Dokumentenfeld: \n\"" + linkDocFieldexpression + "\"\ndes aktiven Datensatzes ist nicht vorhanden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
                                    "Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning);
                            }
                            continue;
                        }
                        if (attachmentDoc.IsUrl || attachmentDoc.IsOpenInOtherSession)
                        {
                            if (displayWarnings)
                            {
                                MessageBox.Show("Das Dokument im Dokumentenfeld: \n\"" + linkDocFieldexpression + "\"\nbeinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet.\nDie Bearbeitung dieses Feldes wird übersprungen.",
                                    "Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning);
                            }
                            continue;
                        }
                        if (attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeDatabase ||
                            attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeOle)
                        {
                            // The table name is the text before the first '-' or '>', and the
                            // table is read directly without the IsItem check used in the
                            // record-ID branch.
                            string contextTableName = linkDocFieldexpression.Split('-', '>')[0];
                            Table contextTable = odb.Tables[contextTableName];
                            if (contextTable.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
                            {
                                var exp = contextTable.Properties["OrgDataLinkedDocDefaultFilePrq"].Value.ToString();
                                if (odb.Parser.CheckExpression(exp, out _) < 0)
                                {
                                    var request = odb.Parser.CreateRequest(exp, OrgDbCreateRequestEnum.OrgDbCreateRequestDefault);
                                    var docname = request.Evaluate().ToString();
                                    // Only the base name of the evaluated default name is kept, so
                                    // "Report.old" becomes "Report" followed by the document's
                                    // default extension.
                                    var newfilename = Path.GetFileNameWithoutExtension(docname);
                                    tempPath = Path.Combine(Path.GetTempPath(), newfilename + attachmentDoc.get_DefaultExtension());
                                }
                                else
                                {
                                    // If the default-name expression is invalid, or if no such
                                    // property exists, the name falls back to the field expression
                                    // without '>' characters plus the default extension.
                                    tempPath = Path.Combine(Path.GetTempPath(), linkDocFieldexpression.Replace(">", string.Empty) + attachmentDoc.get_DefaultExtension());
                                }
                            }
                            else
                            {
                                tempPath = Path.Combine(Path.GetTempPath(), linkDocFieldexpression.Replace(">", string.Empty) + attachmentDoc.get_DefaultExtension());
                            }
                            attachmentDoc.SaveAs(tempPath);
                        }
                        else if (attachmentDoc.Type == OrgDbDocTypesEnum.OrgDbDocTypeLink)
                        {
                            // As in the record-ID branch, the file takes the name of the linked
                            // file.
                            FileInfo fileInfo = new FileInfo(attachmentDoc.LinkName);
                            tempPath = Path.Combine(Path.GetTempPath(), fileInfo.Name);
                            attachmentDoc.SaveAs(tempPath);
                        }
                    }
                }

                // An exported document takes priority over treating the entry as a file path.
                if (tempPath != null)
                {
                    attachmentPath = tempPath;
                }
                else
                {
                    // A document-field entry that produced no document is skipped.
                    if (templateAttachment.StartsWith("%%") && templateAttachment.EndsWith("%%")) continue;
                    //The path it is a relative path so we need to parse it relative to the location where the
                    //template comes from
                    if (!Path.IsPathRooted(templateAttachment))
                    {
                        // Relative file entries are resolved under the template's "Bilder und
                        // Anhänge" folder, the same folder used for relative image sources.
                        attachmentPath = Path.Combine(template._templatePath, "Bilder und Anhänge", templateAttachment);
                    }
                    else
                    {
                        attachmentPath = templateAttachment;
                    }
                }

                try
                {
                    // The file is attached by value at position 1, with its bare file name as the
                    // display name.
                    attachmentFileInfo = new FileInfo(attachmentPath);
                    mail.Attachments.Add(attachmentFileInfo.FullName, OlAttachmentType.olByValue, 1, attachmentFileInfo.Name);
                    if (tempPath != null)
                    {
                        // Delete Files after adding them due to internal PERMISSION ISSUES
                        try
                        {
                            // Only exported temp files are deleted, after they have been attached;
                            // a failed delete is just logged as a warning and the loop goes on.
                            File.Delete(tempPath);
                        }
                        catch (Exception ex)
                        {
                            Log.Warn($"Error while remove tempfile {tempPath}\" \n{ex.Message}");
                        }
                        finally
                        {
                            // tempPath is cleared after each attach so the next entry cannot pick
                            // up this entry's exported file.
                            tempPath = null;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any attach failure is logged and rethrown wrapped in an exception naming the
                    // file, which stops the remaining entries and the rest of BuildMail.
                    if (attachmentFileInfo != null)
                    {
                        Log.FatalFormat("Exception while adding attachment: \"{0}\" - aborting request: {1} ", attachmentFileInfo.FullName, ex);
                        throw new Exception($"Es ist ein Problem beim Hinzufügen des Anhangs: {attachmentFileInfo.Name} aufgetreten.", ex);
                    }
                }
                finally
                {
                    if (Log.IsDebugEnabled) Log.Debug("Leaving...");
                }
            }
        }

        #endregion

    }
}
