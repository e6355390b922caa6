/*
 * Static helpers for the mail component, in three groups. One group saves and loads Template
 * objects as XML, and another makes throw-away paths for mail files inside fresh temp directories.
 * The third resolves field references in template text (subject, body, recipients, signature)
 * through the database parser. Each Parse method treats a list entry as an expression when the
 * parser's CheckExpression returns a negative value, evaluates it in formatted mode and uses the
 * result; other entries are used as literal text. Entries wrapped in %% markers have the markers
 * stripped before that check.
 */
using log4net;
using braraVio.Components.HTMLEMails.Properties;
using braraVio.Interop.DbServer;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Serialization;

namespace braraVio.Components.HTMLEMails
{
      public class Common
      {
            /// <summary>
            ///     Die Logging-Instanz.
            /// </summary>
            private static readonly ILog _logger =
                 LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

            /// <summary>
            ///     Serialisiert das Template synchron in das angegbene Pfad.
            /// </summary>
            /// <param name="template">Das Template-Objekt.</param>
            /// <param name="path">Der Speicherort.</param>
            internal static void Serialize(Template template, string path)
            {
                  // Declared outside the try so the finally block can close it even when the
                  // serializer throws halfway through.
                  FileStream fileStream = null;

                  try
                  {
                        var xmlSerializer = new XmlSerializer(typeof(Template));

                        // An existing file is cut to zero length before writing so no tail of a
                        // longer old template survives; otherwise a new file is created.
                        fileStream = File.Exists(path)
                             ? new FileStream(path, FileMode.Truncate)
                             : new FileStream(path, FileMode.CreateNew);

                        xmlSerializer.Serialize(fileStream, template);
                  }
                  catch (Exception ex)
                  {
                        // Errors are logged and rethrown so the caller learns of a failed save.
                        _logger.Error(ex);
                        // The finally block still closes the stream before the exception reaches
                        // the caller.
                        throw;
                  }
                  finally
                  {
                        if (fileStream != null)
                        {
                              fileStream.Close();
                        }
                  }
            }

            /// <summary>
            ///     Deserialisiert ein <see cref="Template" />objekt aus dem angegebenen Pfad.
            /// </summary>
            /// <param name="path">Der Pfad auf die seriallisierte Template-Datei.</param>
            /// <returns>Ein aus dem Dateisystem geladenes <see cref="Template" />objekt.</returns>
            internal static Template Deserialize(string path)
            {
                  // This check sits outside the try, so a missing file surfaces as
                  // FileNotFoundException rather than being wrapped below.
                  if (!File.Exists(path))
                  {
                        throw new FileNotFoundException("Folgende Datei ist nicht vorhanden: " + path);
                  }

                  // Reading the whole file first means the stream is closed before XML parsing
                  // starts.
                  try
                  {
                        var templateText = File.ReadAllText(path);

                        var xmlSerializer = new XmlSerializer(typeof(Template));

                        Template template;
                        using (TextReader reader = new StringReader(templateText))
                        {
                              template = (Template)xmlSerializer.Deserialize(reader);
                        }

                        return template;
                  }
                  catch (Exception ex)
                  {
                        // Any read or XML failure, including a file that parses but is not a
                        // Template, reaches callers only as CorruptTemplateException carrying the
                        // path.
                        throw new CorruptTemplateException(path, ex);
                  }
            }

            /// <summary>
            ///     Deserialisiert das angegebene Template und gibt dieses als <see cref="Template" />. zurück.
            /// </summary>
            /// <returns>Das angegebene Template</returns>
            public static Template GetTemplate(string templatePath)
            {
                  // Every failure, including the missing-file case thrown just below, is caught,
                  // logged and turned into a null result, so callers must check for null.
                  try
                  {
                        if (!File.Exists(templatePath))
                        {
                              string errorMessage =
                                   string.Format("Template: \"{0}\" wasn`t found - aborting request", templatePath);

                              _logger.Fatal(errorMessage);
                              throw new FileNotFoundException(errorMessage);
                        }

                        var template = Deserialize(templatePath);

                        _logger.InfoFormat("Template generated for \"{0}\"", templatePath);

                        return template;
                  }
                  catch (Exception ex)
                  {
                        _logger.Error(ex);
                  }

                  return null;
            }

            /// <summary>
            /// Each call makes a new, randomly named directory under the system temp path. Failures
            /// are logged and rethrown.
            /// </summary>
            private static string GetTempDirectory()
            {
                  try
                  {
                        // create temp dir

                        var tempPath = Path.GetTempPath();
                        var tempFileName = Path.GetRandomFileName();

                        var temporaryPathDir = Path.Combine(tempPath, tempFileName);

                        Directory.CreateDirectory(temporaryPathDir);

                        _logger.InfoFormat("Temp-Dir created: \"{0}\"", temporaryPathDir);

                        return temporaryPathDir;
                  }
                  catch (Exception ex)
                  {
                        _logger.FatalFormat("Exception while creating temp dir - aborting request: {0}", ex);

                        throw;
                  }
            }

            /// <summary>
            /// Deletes recursively; null or empty input is ignored, and a failed delete is only
            /// logged, never thrown.
            /// </summary>
            internal static void DeleteTempDir(string tempDir)
            {
                  try
                  {
                        if (!string.IsNullOrEmpty(tempDir))
                        {
                              Directory.Delete(tempDir, true);
                        }
                  }
                  catch (Exception ex)
                  {
                        _logger.WarnFormat("Exception while deleting temp dir \"{0}\": {1}", tempDir, ex);
                  }
            }

            private static string GetRandomFileName()
            {
                  // Path.GetRandomFileName returns an 8.3-style name; ChangeExtension replaces its
                  // random extension with the mail extension from the resources.
                  var fileName = Path.ChangeExtension(Path.GetRandomFileName(), Resources.EmlMailExtensionWithDot);

                  _logger.InfoFormat("Random filename for mailtype {0} created: \"{0}\"", fileName);

                  return fileName;
            }

            /// <summary>
            ///     Erstellt ein temporäres Verzeichnis und gibt 'einen pfad mit random generierten dateinamen zurück.
            /// </summary>
            /// <returns>Einen Pfad mit einem random generierten Dateinamen</returns>
            internal static string GetTempFile()
            {
                  // create temp dir

                  var temporaryPathDir = GetTempDirectory();

                  // random file name

                  var fileName = GetRandomFileName();


                  // Only the directory exists on disk; the file itself is not created here. Each
                  // call yields its own directory, which DeleteTempDir can remove as a whole.
                  var results = Path.Combine(temporaryPathDir, fileName);

                  _logger.InfoFormat("Complete filePath: \"{0}\"", results);

                  return results;
            }

            /// <summary>
            ///     Parsed den Betreffs nach eventuellen Feldreferenzen und gibt das Auflösungsergebnis zurück.
            /// </summary>
            /// <param name="subjects">Die Liste der Strings, die für den Betreff verwendet werden soll.</param>
            /// <param name="odb">Die Datenbankreferenz zur Datenbank.</param>
            /// <returns>
            ///     Den Inhalt der Feldreferenz, wenn der angegebene String eine Feldreferenz ist, ansonsten den
            ///     angegebenen String.
            /// </returns>
            public static string ParseSubject(List<string> subjects, Database odb)
            {
                  // Resolved entries are written back to back with no separator, so e.g. a literal
                  // prefix followed by a field reference forms one subject line.
                  using (var stringWriter = new StringWriter())
                  {
                        foreach (var oneSubject in subjects)
                        {
                              // Null or empty entries add nothing.
                              if (string.IsNullOrEmpty(oneSubject))
                              {
                                    continue;
                              }

                              var parsedSubject = oneSubject;

                              // Markers are only stripped when the entry both starts and ends with
                              // them; Replace then removes every "%%" in the entry, inner ones
                              // included. Example: "%%Name%%" becomes "Name".
                              if (parsedSubject.StartsWith("%%") && parsedSubject.EndsWith("%%"))
                              {
                                    parsedSubject = parsedSubject.Replace("%%", string.Empty);
                              }

                              int reference;
                              // Entries without markers are also checked, so plain text that the
                              // parser accepts as an expression is evaluated too.
                              if (odb.Parser.CheckExpression(parsedSubject, out reference) < 0)
                              {
                                    var parsedValue =
                                         odb.Parser.CreateRequest(parsedSubject, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                              .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted)
                                              .ToString();

                                    if (!string.IsNullOrEmpty(parsedValue))
                                    {
                                          // Line breaks in the value become spaces so the subject
                                          // stays on one line; an empty value adds nothing.
                                          stringWriter.Write(parsedValue.Replace(Environment.NewLine, " "));
                                    }
                              }
                              else
                              {
                                    // Text the parser rejects is kept as is, after any marker
                                    // stripping.
                                    stringWriter.Write(parsedSubject);
                              }
                        }

                        return stringWriter.ToString();
                  }
            }

            /// <summary>
            ///     Parsed den Bodytext nach eventuellen Feldreferenzen und gibt die jeweiligen Auflösungsergebnisse zurück.
            /// </summary>
            /// <param name="body">Die Liste der Strings, die für den Bodytext verwendet werden soll.</param>
            /// <param name="odb">Die Datenbankreferenz zur Datenbank.</param>
            /// <returns>Der geparsete Bodytext.</returns>
            public static string ParseBody(List<string> body, Database odb)
            {
                  // An empty list gives an empty string without touching the writer or the parser.
                  if (body.Count == 0)
                  {
                        return string.Empty;
                  }

                  using (var stringWriter = new StringWriter())
                  {
                        foreach (var oneBody in body)
                        {
                              var parsedBody = oneBody;

                              // The lazy ".*?" stops at the first closing marker, so "Hi %%A%% and
                              // %%B%%" yields two matches, "%%A%%" and "%%B%%", instead of one
                              // spanning both.
                              var regExField = new Regex("%%.*?%%");
                              // Matches are taken from the unmodified entry while replacements go
                              // into parsedBody, so inserted values are never scanned again.
                              foreach (Match regExResult in regExField.Matches(oneBody))
                              {
                                    var completeID = regExResult.Value.Replace("%%", string.Empty);

                                    int reference;
                                    // A reference the parser rejects stays in the text with its
                                    // markers.
                                    if (odb.Parser.CheckExpression(completeID, out reference) < 0)
                                    {
                                          var parsedValue =
                                               odb.Parser.CreateRequest(completeID, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                                    .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted);

                                          // A null evaluation also leaves the marker in place; an
                                          // empty string removes it.
                                          if (parsedValue != null)
                                          {
                                                // String.Replace swaps every occurrence of the
                                                // marker, so a reference repeated in one entry is
                                                // resolved everywhere at once.
                                                parsedBody = parsedBody.Replace(regExResult.Value,
                                                     (string)parsedValue);
                                          }
                                    }
                              }

                              // Entries are joined without separators, in list order.
                              stringWriter.Write(parsedBody);
                        }

                        return stringWriter.ToString();
                  }
            }

            /// <summary>
            ///     Parsed die CC- und BCC-Recipient-Strings nach eventuellen Feldreferenzen und gibt das Auflösungsergebnis zurück.
            /// </summary>
            /// <param name="recipientsList">Die CC- bzw. Bcc-Recipient-Liste.</param>
            /// <param name="odb">Die Datenbankreferenz zur Datenbank.</param>
            /// <returns>Die geparsete Liste.</returns>
            public static List<string> ParseCcBccLists(List<string> recipientsList, Database odb)
            {
                  // Returns a new list; the input list is not changed.
                  var results = new List<string>();

                  if (recipientsList.Count == 0)
                  {
                        return results;
                  }

                  using (var stringWriter = new StringWriter())
                        foreach (var oneEml in recipientsList)
                        {
                              // Output keeps input order and duplicates; null or empty entries are
                              // skipped.
                              if (string.IsNullOrEmpty(oneEml))
                              {
                                    continue;
                              }

                              var parsedEml = oneEml;
                              // Same stripping as in ParseSubject: "%%X%%" becomes "X".
                              if (parsedEml.StartsWith("%%") && parsedEml.EndsWith("%%"))
                              {
                                    parsedEml = parsedEml.Replace("%%", string.Empty);
                              }

                              int reference;
                              // A valid expression adds its evaluated value, or nothing if that
                              // value is blank.
                              if (odb.Parser.CheckExpression(parsedEml, out reference) < 0)
                              {
                                    var parsedValue =
                                         (string)odb.Parser.CreateRequest(parsedEml, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                              .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted);

                                    // Blank results are dropped, so the returned list can be
                                    // shorter than the input.
                                    if (string.IsNullOrWhiteSpace(parsedValue))
                                    {
                                          continue;
                                    }

                                    results.Add(parsedValue);
                              }
                              else
                              {
                                    // Rejected text, such as a literal address, is kept as is.
                                    results.Add(parsedEml);
                              }
                        }

                  return results;
            }

            /// <summary>
            ///     Parsed die Recipient-List nach eventuellen Feldreferenzen und gibt die jeweiligen Auflösungsergebnisse zurück.
            /// </summary>
            /// <param name="recipients">Recipient-Liste, die geparset werden soll.</param>
            /// <param name="odb">Die Datenbankreferenz zur Datenbank.</param>
            /// <returns>Die geparsete Recipient-Liste.</returns>
            public static List<string> ParseRecipients(List<string> recipients, Database odb)
            {
                  var results = new List<string>();

                  if (recipients.Count == 0)
                  {
                        return results;
                  }


                  // Same per-entry rules as ParseCcBccLists: skip empty entries, strip wrapping
                  // markers, resolve valid expressions and keep the rest literally.
                  foreach (var oneEmailAddress in recipients)
                  {
                        if (string.IsNullOrEmpty(oneEmailAddress))
                        {
                              continue;
                        }

                        var parsedEmailAddress = oneEmailAddress;
                        if (parsedEmailAddress.StartsWith("%%") && parsedEmailAddress.EndsWith("%%"))
                        {
                              parsedEmailAddress = parsedEmailAddress.Replace("%%", string.Empty);
                        }

                        int reference;
                        // A negative CheckExpression result is taken to mean the text is a
                        // resolvable expression.
                        if (odb.Parser.CheckExpression(parsedEmailAddress, out reference) < 0)
                        {
                              var parsedValue =
                                   (string)odb.Parser.CreateRequest(parsedEmailAddress, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                        .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted);

                              // A reference that resolves to blank text contributes no recipient
                              // at all.
                              if (string.IsNullOrWhiteSpace(parsedValue))
                              {
                                    continue;
                              }

                              results.Add(parsedValue);
                        }
                        else
                        {
                              // The stripped text, not the original entry, is what gets added.
                              results.Add(parsedEmailAddress);
                        }
                  }

                  return results;
            }

            /// <summary>
            ///     Parsed die Signatur nach eventuellen Feldreferenzen und gibt das jeweilige Auflösungsergebnis zurück.
            /// </summary>
            /// <param name="signature">Signatur, die geparsed werden soll.</param>
            /// <param name="odb">Die Datenbankreferenz zur Datenbank.</param>
            /// <returns>Geparsete Signatur.</returns>
            public static string ParseSignature(List<string> signature, Database odb)
            {
                  // An empty list returns early; entries are not checked for null or empty as in
                  // the other Parse methods.
                  if (signature.Count == 0)
                  {
                        return string.Empty;
                  }

                  var result = string.Empty;

                  foreach (var oneSingature in signature)
                  {
                        var parsedSignature = oneSingature;
                        // The stripped text is used only for the expression check and evaluation.
                        if (parsedSignature.StartsWith("%%") && parsedSignature.EndsWith("%%"))
                        {
                              parsedSignature = parsedSignature.Replace("%%", string.Empty);
                        }

                        int reference;
                        // A valid expression contributes its evaluated value; an empty value
                        // contributes nothing.
                        if (odb.Parser.CheckExpression(parsedSignature, out reference) < 0)
                        {
                              var parsedValue =
                                   (string)odb.Parser.CreateRequest(parsedSignature, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                        .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted);

                              // Values are joined with no separator between entries.
                              if (!string.IsNullOrEmpty(parsedValue))
                              {
                                    result += parsedValue;
                              }
                        }
                        else
                        {
                              // This branch appends the entry as given, with any %% markers still
                              // in place.
                              result += oneSingature;
                        }
                  }

                  return result;
            }
      }
}
