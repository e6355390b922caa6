/*
 * Fills an Outlook mail from an email template, resolving placeholders through the database stored
 * by Init, so Init must run before BuildMail. BuildMail reads the body Outlook already put in the
 * mail as the signature, sets subject, CC and BCC, adds recipients and attachments, and writes the
 * body last as plain text or HTML. For HTML, local images are attached as embedded items and
 * rewritten to cid: links. Attachments are file paths or database document fields, which are first
 * saved to temp files.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Utilities.Parsers;
using Exception = System.Exception;

namespace braraVio.Outlook.Synchronisation.Managers.Builders
{
	/// <summary>
	/// Builder Klasse, welche man für die Erzeugung einer Outlook Mail benutzt.
	/// </summary>
	internal class MailBuilder : API.Interfaces.Managers.Builders.IMailBuilder
	{
		/// <summary>
		/// Set only by Init; the parse calls read it, and AddMailAttachments calls NewSession on
		/// it, so it must not be null when BuildMail runs.
		/// </summary>
		private Database _database;

		public void Init(braraVio.Interop.DbServer.Database db)
		{
			_database = db;
		}

		public void BuildMail(IEmailTemplate template, MailItem mail, bool displayAttachmentWarnings)
		{
			var customBody = string.Empty;

			// Read before anything writes to the mail, so it holds the body Outlook prefilled; for
			// rich-text or unspecified formats it stays empty.
			var signatureText = string.Empty;
			//Get signature from current outlook account
			if(mail.BodyFormat == OlBodyFormat.olFormatPlain)
				signatureText = mail.Body;
			if(mail.BodyFormat == OlBodyFormat.olFormatHTML)
				signatureText = mail.HTMLBody;

			PopulateMailFromDb(template, mail);
			customBody += OlEmailItem.ParseBody(template.Body, _database);
			AddMailRecipients(template, mail);

			AddMailAttachments(template, mail, _database, displayAttachmentWarnings);
			CreateMailBody(template, mail, customBody, signatureText);
		}

		/// <summary>
		/// Overwrites Subject, CC and BCC entirely; anything already in those fields is lost.
		/// </summary>
		private void PopulateMailFromDb(IEmailTemplate template, MailItem mail)
		{
			mail.Subject = OlEmailItem.ParseSubject(template.Subject, _database);
			mail.CC = OlEmailItem.ParseMailCCandBCC(template.CCs, _database);
			mail.BCC = OlEmailItem.ParseMailCCandBCC(template.BCCs, _database);
		}

		private void CreateMailBody(IEmailTemplate template, MailItem mail, string customBody, string signature)
		{
			// Any type other than HTML, including unknown values, gives a plain-text body.
			switch (template.Type)
			{
				case BodyType.HTML:
					CreateHtmlMailBody(customBody, template, mail, signature);
					break;
				case BodyType.Text:
					CreateTextMailBody(customBody, template, mail, signature);
					break;
				default:
					CreateTextMailBody(customBody, template, mail, signature);
					break;
			}
		}

		/// <summary>
		/// Appends the template text and a signature to the existing plain body. Example: captured
		/// body "Gruß", blank template signature, text "Hallo" gives "Hallo", a newline, then
		/// "Gruß".
		/// </summary>
		private void CreateTextMailBody(string customBody, IEmailTemplate template, MailItem mail, string signatureText)
		{
			mail.BodyFormat = OlBodyFormat.olFormatPlain;

			var signature = OlEmailItem.ParseSignature(template.Signature, _database);

			//Wenn kein PlainText Teil in den Optionen hinterlegt ist, nimm die Signatur aus der Outlook Emailaccount Konfiguration
			if (string.IsNullOrWhiteSpace(signature))
			{
				signature = signatureText;
				// Needed because signatureText was read from this same body; without it the
				// signature would appear before and after the template text.
				mail.Body = string.Empty;
			}
			
			// The existing plain body is kept and the template text is appended after it, so a
			// body already holding a signature keeps it in front, unless that signature is
			// taken as the fallback signature above.
			mail.Body = mail.Body + customBody + Environment.NewLine + signature;
		}

		/// <summary>
		/// Replaces the HTML body with the converted template text plus a signature, then embeds
		/// local images; the previous body is not kept in front.
		/// </summary>
		private void CreateHtmlMailBody(string customBody, IEmailTemplate template, MailItem mail, string signatureHtml)
		{
			mail.BodyFormat = OlBodyFormat.olFormatHTML;
			// Two steps so CRLF and bare LF each become one <BR/>: "a\r\nb\nc" becomes
			// "a<BR/>b<BR/>c". The signature is not converted.
			customBody = customBody.Replace(Environment.NewLine, "\n");
			customBody = customBody.Replace("\n", "<BR/>");

			var signature = OlEmailItem.ParseSignature(template.Signature, _database);

			
			//Wenn kein HTML Teil in den Optionen hinterlegt ist, nimm die Signatur aus der Outlook Emailaccount Konfiguration
			if (string.IsNullOrWhiteSpace(signature))
				signature = signatureHtml;

			// Without a template signature this appends the whole body captured in BuildMail,
			// which is empty unless the mail was HTML.
			mail.HTMLBody = customBody + signature;

			// Must follow the assignment above, since it scans and rewrites that body.
			AttachImagesToMail(mail, template);
		}

		/// <summary>
		/// Collects &lt;img&gt; sources that are not cid:, http(s) or data:image references,
		/// attaches each existing file as an embedded item and rewrites its references to cid:
		/// links.
		/// </summary>
		private static void AttachImagesToMail(MailItem mail, IEmailTemplate template)
		{
			var embeddedImagesPath = new List<string>();
			// Builds content ids only: keeps just ASCII letters, digits and dots of the file name.
			var rgx = new Regex("[^a-zA-Z0-9.]");

			//Search for src url with <img> tag
			var regex = new Regex(@"<img.+?src=[""'](?!cid:|http://|https://|data:image/)(.+?)[""'].+?>", RegexOptions.IgnoreCase | RegexOptions.Multiline);
			// Without RegexOptions.Singleline the dots skip line breaks, so an <img> tag split
			// across lines is not found; group 1 holds the quoted src value.
			var matches = regex.Matches(mail.HTMLBody);

			foreach (Match match in matches)
			{
				embeddedImagesPath.Add(match.Groups[1].Value);
			}

			//remove duplicates
			embeddedImagesPath = embeddedImagesPath.Distinct().ToList();

			//set relative paths after the template path
			for (var i = embeddedImagesPath.Count -1; i >= 0; i--)
			{
				// Only the double-quoted src="..." form is rewritten: TemplatePath C:\Vorlage and
				// src="logo.png" become C:\Vorlage\Bilder und Anhänge\logo.png.
				if (!Path.IsPathRooted(embeddedImagesPath[i]))
				{
					mail.HTMLBody = mail.HTMLBody.Replace(
						"src=\"" + embeddedImagesPath[i] + "\"",
						"src=\"" + Path.Combine(template.TemplatePath, "Bilder und Anhänge", embeddedImagesPath[i]) + "\"");

					// The list gets the same absolute path, so File.Exists and the cid:
					// replacement below match the text now in the body.
					embeddedImagesPath[i] = Path.Combine(template.TemplatePath, "Bilder und Anhänge", embeddedImagesPath[i]);
				}
			}
			
			//add attachments
			foreach (var path in embeddedImagesPath)
			{
				if (File.Exists(path))
				{
					var attachment = mail.Attachments.Add(path, OlAttachmentType.olEmbeddeditem, null, "EVEembededImage");
					var guid = Guid.NewGuid();
					var filename  = Path.GetFileName(path);
					filename = rgx.Replace(filename, "");
					// Example: "mein logo.png" gives "Orgmeinlogo.png@" followed by a new GUID, so
					// each attachment gets its own id.
					var id = "Org" + filename + "@" + guid;
					// Stores the id in the attachment property named by this MAPI tag; the body
					// then refers to the image as cid: plus the same id.
					attachment.PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x3712001E", id);

					// Replaces every occurrence of the path text in the body, not only inside src
					// attributes.
					mail.HTMLBody = mail.HTMLBody.Replace(path, "cid:"+id);
				}
				else
				{
					// No attachment is added and the body keeps the file path.
					MessageBox.Show($"Die Datei {path} wurde nicht gefunden und wird nicht hinzugefügt." + Environment.NewLine + "Bitte prüfen Sie Ihre Vorlage.", "Outlook Connector - Eingebettete Bilder hinzufügen");
				}
			}
		}

		/// <summary>
		/// Each address is added and resolved; the Resolve result is not checked, so an unresolved
		/// name stays in the list.
		/// </summary>
		private void AddMailRecipients(IEmailTemplate template, _MailItem mail)
		{
			foreach (var address in OlEmailItem.ParseMailAdresses(template.Recipients, _database))
			{
				mail.Recipients.Add(address).Resolve();
			}
		}

		/// <summary>
		/// Entries like %%%expression;recordId%%% are found by record in a new session, and
		/// %%expression%% entries are evaluated on odb; both save the document to a temp file that
		/// is deleted once attached. Other entries are paths. tempFilePath and thisAttachment carry
		/// over between entries.
		/// </summary>
		private static void AddMailAttachments(IEmailTemplate template, _MailItem mail, Database odb, bool displayWarnings = true)
		{
			FileInfo thisAttachment = null;
			string tempFilePath = null;
			string attachPath = string.Empty;
			var newSession = odb.NewSession();

			foreach (var attach in template.Attachments)
			{
				if (attach == string.Empty || attach == null) continue;

				if (attach.StartsWith("%%%") && attach.EndsWith("%%%"))
				{
					// "%%%Kunden->Vertrag;17%%%" gives expression "Kunden->Vertrag", record "17"
					// and table "Kunden" (text before the first '-' or '>'); without ';' the [1]
					// index throws.
					var expressionDocumentFieldReference = attach.Replace("%%%", string.Empty);
					var expressionDocument = expressionDocumentFieldReference.Split(';')[0];
					var recordId = expressionDocumentFieldReference.Split(';')[1];
					var tableString = expressionDocumentFieldReference.Split('-', '>')[0];
					// A missing table or "ID" index lets the entry fall through, without a
					// warning, to the path handling below.
					if (newSession.Tables.IsItem(tableString))
					{
						var table = newSession.Tables[tableString];

						if (table.Indexes.IsItem("ID"))
						{
							if (table.FindOid(recordId,
								OrgDbNavEnum.OrgDbNavEqual | OrgDbNavEnum.OrgDbNavAnyType |
								OrgDbNavEnum.OrgDbNavOrFirst))
							{
								// Evaluation proceeds only when CheckExpression returns a negative
								// value.
								if (newSession.Parser.CheckExpression(expressionDocument, out _) < 0)
								{
									var requestDocument = newSession.Parser.CreateRequest(expressionDocument);
									var document = (Document)requestDocument.Evaluate();

									// With displayWarnings false each skip branch continues
									// silently; otherwise a warning box comes first.
									if (document == null)
									{
										if (!displayWarnings) continue;
										MessageBox.Show("Das Dokument im Dokumentenfeld:\n\"" + expressionDocument +
														"\"\nmit der Datansatz ID:\n\"" + recordId +
														"\"\nist nicht vorhanden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
											"Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
											MessageBoxIcon.Warning);
										continue;
									}
									if (document.IsUrl || document.IsOpenInOtherSession)
									{
										if (!displayWarnings) continue;
										MessageBox.Show("Das Dokument  mit der ID:\n\"" + recordId +
														"\"\nim Dokumentenfeld:\n\"" + expressionDocument +
														"\"\nbeinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet.\nDie Bearbeitung dieses Feldes wird übersprungen.",
											"Outlook Connector - AddMailAttachments", MessageBoxButtons.OK,
											MessageBoxIcon.Warning);
										continue;
									}
									// Without a usable OrgDataLinkedDocDefaultFilePrq expression,
									// the name is the field expression without '>':
									// "Kunden->Vertrag" gives "Kunden-Vertrag" plus the default
									// extension.
									if (document.Type == OrgDbDocTypesEnum.OrgDbDocTypesStorage ||
										document.Type == OrgDbDocTypesEnum.OrgDbDocTypesLink)
									{
										if (table.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
										{
											var defaultFilePrq = newSession.Tables[tableString].Properties["OrgDataLinkedDocDefaultFilePrq"].Value.ToString();
											if (newSession.Parser.CheckExpression(defaultFilePrq, out _) < 0)
											{
												var expressionObjectRequest = newSession.Parser.CreateRequest(defaultFilePrq);
												var expressionObject = expressionObjectRequest.Evaluate();
												// The temp file name comes from the table's
												// default-file expression, with characters not valid
												// in a file name replaced, plus the document's
												// default extension.
												tempFilePath = Path.Combine(
													Path.GetTempPath(),
													Convert.ToString(expressionObject).ReplaceInvalidPathChars('_') + document.get_DefaultExtension());
											}
											else
											{
												tempFilePath = Path.Combine(
													Path.GetTempPath(),
													expressionDocument.Replace(">", string.Empty) + document.get_DefaultExtension());

											}
										}
										else
										{
											tempFilePath = Path.Combine(
												Path.GetTempPath(),
												expressionDocument.Replace(">", string.Empty) + document.get_DefaultExtension());
										}
										document.SaveAs(tempFilePath);
									}
									else if (document.Type == OrgDbDocTypesEnum.OrgDbDocTypesOle)
									{
										// OLE documents keep the file name of their LinkName in
										// the temp folder.
										var attachedFile = new FileInfo(document.LinkName);
										tempFilePath = Path.Combine(
											Path.GetTempPath(),
											attachedFile.Name);
										document.SaveAs(tempFilePath);
									}
								}
							}
							else
							{
								if (!displayWarnings) continue;
								MessageBox.Show("Das Dokument mit der ID:\n\"" + recordId + "\"\nim Dokumentenfeld:\n\"" +
												expressionDocument + "\"\nkonnte nicht gefunden werden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
									"Outlook Connector - AddMailAttachments", MessageBoxButtons.OK, MessageBoxIcon.Warning);
								continue;
							}
						}
					}
				}

				// Evaluated on odb without a record lookup; the table name is derived only to read
				// the file-name property.
				if (attach.StartsWith("%%") && attach.EndsWith("%%"))
				{
					var expressionDocument = attach.Replace("%%", string.Empty);
					if (odb.Parser.CheckExpression(expressionDocument, out _) < 0)
					{
						var requestDocument = odb.Parser.CreateRequest(expressionDocument);
						var document = (Document)requestDocument.Evaluate();

						if (document == null)
						{
							if (!displayWarnings) continue;
							MessageBox.Show("Das Dokument im Dokumentenfeld: \n\"" + expressionDocument + "\"" +
											"\ndes aktiven Datensatzes ist nicht vorhanden.\nDie Bearbeitung dieses Feldes wird übersprungen.",
								"Outlook Connector - AddMailAttachments", MessageBoxButtons.OK, MessageBoxIcon.Warning);
							continue;
						}
						if (document.IsUrl ||
							document.IsOpenInOtherSession)
						{
							if (!displayWarnings) continue;
							MessageBox.Show("Das Dokument im Dokumentenfeld: \n\"" + expressionDocument + "\"" +
											"\nbeinhaltet eine URL oder ist bereits in einer anderen Sitzung geöffnet.\nDie Bearbeitung dieses Feldes wird übersprungen.",
								"Outlook Connector - AddMailAttachments", MessageBoxButtons.OK, MessageBoxIcon.Warning);
							continue;
						}
						if (document.Type == OrgDbDocTypesEnum.OrgDbDocTypesStorage ||
							document.Type == OrgDbDocTypesEnum.OrgDbDocTypesLink)
						{
							var tableString = expressionDocument.Split('-', '>')[0];
							var table = odb.Tables[tableString];
							if (table.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
							{
								var defaultFilePrq = table.Properties["OrgDataLinkedDocDefaultFilePrq"].Value.ToString();
								if (odb.Parser.CheckExpression(defaultFilePrq, out _) < 0)
								{
									var expressionObjectRequest = odb.Parser.CreateRequest(defaultFilePrq);
									var expressionObject = expressionObjectRequest.Evaluate();
									// Unlike the %%% branch, this takes the result's file name
									// without its extension and does not replace invalid
									// characters.
									tempFilePath = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(expressionObject.ToString()) + document.get_DefaultExtension());
								}
								else
								{
									tempFilePath = Path.Combine(
										Path.GetTempPath(),
										expressionDocument.Replace(">", string.Empty) + document.get_DefaultExtension());
								}
							}
							else
							{
								tempFilePath = Path.Combine(
									Path.GetTempPath(),
									expressionDocument.Replace(">", string.Empty) + document.get_DefaultExtension());
							}
							document.SaveAs(tempFilePath);
						}
						else if (document.Type == OrgDbDocTypesEnum.OrgDbDocTypesOle)
						{
							var attachedFile = new FileInfo(document.LinkName);
							tempFilePath = Path.Combine(
								Path.GetTempPath(),
								attachedFile.Name);
							document.SaveAs(tempFilePath);
						}
					}
				}

				// A temp file from either document branch takes precedence over the entry text.
				if (tempFilePath != null)
				{
					attachPath = tempFilePath;
				}
				// A document-field entry that produced no document is skipped.
				else if (attach.StartsWith("%%") && attach.EndsWith("%%"))
				{
					continue;
				}
				else if (!Path.IsPathRooted(attach))
				{
					// "Preise.pdf" with TemplatePath C:\Vorlage gives C:\Vorlage\Bilder und
					// Anhänge\Preise.pdf.
					attachPath = Path.Combine(template.TemplatePath, "Bilder und Anhänge", attach);
				}
				else
				{
					attachPath = attach;
				}
				
				try
				{
					thisAttachment = new FileInfo(attachPath);
					// Added by value at position 1, with the file name as display name.
					mail.Attachments.Add(thisAttachment.FullName, OlAttachmentType.olByValue, 1, thisAttachment.Name);
					if (tempFilePath != null)
					{
						try
						{
							// Deleted only after Add returns; a failed delete is ignored, and
							// finally clears tempFilePath so the next entry does not reuse it.
							File.Delete(tempFilePath);
						}
						catch (Exception)
						{
							//ignored
						}
						finally
						{
							tempFilePath = null;
						}
					}
				}
				catch (Exception e)
				{
					// When thisAttachment is set, the failure is rethrown with the file name and
					// the remaining entries are not processed.
					if (thisAttachment != null)
						throw new Exception($"Es ist ein Problem beim Hinzufügen des Anhangs: {thisAttachment.Name} aufgetreten.", e);
				}
			}
		}
		
	}
}
