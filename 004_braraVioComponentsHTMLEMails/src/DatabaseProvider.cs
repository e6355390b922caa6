/*
 * Stores a saved mail file in a record's document field and then optionally stamps that record's
 * date and done fields. Save locates the table and record, copies the body into the memo field,
 * and stores the file either inside the database or as an external document, depending on a table
 * property. It remembers the table in _targetTable, which UpdateFields and its helpers read, so
 * UpdateFields only works on a table after Save has run. Whether the date and done fields are
 * touched is decided once in the constructor, from a user-private property or else a database
 * property. SaveTemplate is separate: it uses its own local table and does not change
 * _targetTable.
 */
using log4net;
using braraVio.Components.HTMLEMails.Properties;
using braraVio.Interop.DbServer;
using System;
using System.IO;
using System.Reflection;

namespace braraVio.Components.HTMLEMails
{
      internal class DatabaseProvider
      {
            /// <summary>
            /// Field names are looked up by name at run time; a table without a given field simply
            /// skips the step that uses it.
            /// </summary>
            private const string DateToFieldName = "DatumBis";
            private const string DateFieldName = "Datum";
            private const string MemoFieldName = "Memo";
            private const string DoneFieldName = "Erledigt";
            private const string SubjectFieldName = "Betreff";

            #region Felder

            /// <summary>
            ///     Die Logging-Instanz.
            /// </summary>
            private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

            private readonly Database _database;
            private readonly bool _updateDateField;
            private readonly bool _updateDoneField;
            /// <summary>
            /// Treated like an empty value: a date field holding this value counts as unset, and it
            /// is written back to clear DatumBis.
            /// </summary>
            private readonly DateTime _orgMinDateTime = new DateTime(1899, 12, 30, 0, 0, 0);

            /// <summary>
            /// Set only by Save; SetDateField, SetDoneField and UpdateDateToFieldIfNecessary all
            /// dereference it.
            /// </summary>
            private Table _targetTable;

            #endregion Felder

            #region Konstruktoren

            public DatabaseProvider(Database db)
            {
                  _database = db;

                  // _database must be assigned first, because GetProperyValue reads both settings
                  // from it.
                  _updateDateField = GetProperyValue("OSOLC_SetDate", true);
                  _updateDoneField = GetProperyValue("OSOLC_SetDoneField", true);

                  _logger.InfoFormat("OSOLC_SetDate: {0}", _updateDateField);
                  _logger.InfoFormat("OSOLC_SetDoneField: {0}", _updateDoneField);
            }

            #endregion Konstruktoren

            #region Methoden

            internal void Save(string emailPath, Mail eMail, string table, string field, string recOid)
            {
                  // The table name is checked up front; an unknown table throws
                  // ApplicationException before anything is logged as a save attempt.
                  if (!_database.Tables.IsItem(table))
                  {
                        _logger.ErrorFormat("Table {0} doesn`t exist", table);
                        throw new ApplicationException($"Tabelle {table} nicht gefunden.");
                  }

                  _targetTable = _database.Tables[table];

                  var startTime = DateTime.Now;

                  try
                  {
                        // The item name comes from the table's link-name expression, or from
                        // recOid when that cannot be evaluated, and gets the mail extension.
                        var desiredItemName = GetDefaultItemName(_targetTable, recOid) + Resources.EmlMailExtensionWithDot;

                        // Built from a bare name, this FileInfo resolves against the process's
                        // current directory.
                        var desiredPath = new FileInfo(desiredItemName);
                        var storageLocationIsIntern = GetDocumentStorageLocation(_targetTable);

                        // Positions the table on the record; a record that cannot be found aborts
                        // with RecordOidMissingException, which the catch below logs and rethrows.
                        if (!_targetTable.FindOid(recOid, OrgDbNavEnum.OrgDbFindRecByOid))
                        {
                              _logger.Fatal("Der Datensatz, in der die Mail gespeichert werden sollte, kann nicht gefunden werden.");

                              throw new RecordOidMissingException("Der Datensatz, in der die Mail gespeichert werden sollte, kann nicht gefunden werden.");
                        }

                        // The body text is copied into the memo field only when the table has one.
                        if (_targetTable.Fields.IsItem(MemoFieldName))
                        {
                              _targetTable.Fields[MemoFieldName].Value = eMail.BodyText;
                        }

                        // True means the document goes into the database; any value the property
                        // converter does not recognize yields false, so the external path is
                        // taken.
                        if (storageLocationIsIntern)
                        {
                              SetDocumentIntern(emailPath, desiredPath, _targetTable, field);
                        }
                        else
                        {
                              SetDocumentExtern(emailPath, _targetTable, field);
                        }

                        // Both storage helpers already write; this final Write also commits the
                        // memo value in the case where the external helper skipped its write.
                        _targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);

                        _logger.Info("Mail was successfully saved " + ((storageLocationIsIntern) ? "internally" : "externally"));
                  }
                  catch (Exception ex)
                  {
                        _logger.FatalFormat("Exception while saving mail - aborting request: {0}", ex);

                        throw;
                  }

                  var endTime = DateTime.Now;
                  // A tick is 100 ns, so dividing by 10,000,000 gives seconds: 15,000,000 ticks
                  // logs as 1.5.
                  var duration = endTime.Ticks - startTime.Ticks;
                  _logger.DebugFormat("Duration: {0} sec", duration / 10000000.0);
            }


            private void SetDoneField(bool isDone)
            {
                  // Tables without a done field are left untouched.
                  if (!_targetTable.Fields.IsItem(DoneFieldName))
                  {
                        return;
                  }

                  // The flag is written and committed immediately, independent of the date update.
                  _targetTable.Fields[DoneFieldName].Value = isDone;

                  _targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);

                  _logger.InfoFormat("SetDoneField: {0} {1}", DoneFieldName, isDone);
            }

            private void SetDateField()
            {
                  // The same timestamp feeds both the end-date shift and the date field.
                  var currentDate = DateTime.Now;

                  if (!_targetTable.Fields.IsItem(DateFieldName))
                  {
                        return;
                  }

                  // Runs before the date field is overwritten, because it needs the old date to
                  // measure the span.
                  UpdateDateToFieldIfNecessary(currentDate);

                  _targetTable.Fields[DateFieldName].Value = currentDate;

                  _targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);

                  _logger.InfoFormat("SetDateField {0} to: {1}", DateFieldName, currentDate.ToString());
            }

            private void UpdateDateToFieldIfNecessary(DateTime currentDate)
            {
                  if (!_targetTable.Fields.IsItem(DateToFieldName))
                  {
                        return;
                  }

                  // A value that is not a DateTime comes back null and counts as unset.
                  var dateToFieldValue = _targetTable.Fields[DateToFieldName].Value as DateTime?;

                  // No end date, or the empty marker value, means there is nothing to shift.
                  if (dateToFieldValue == null || dateToFieldValue == _orgMinDateTime)
                  {
                        return;
                  }

                  var dateFieldValue = _targetTable.Fields[DateFieldName].Value as DateTime?;

                  // An end date with no start date cannot keep a span, so it is reset to the empty
                  // marker value.
                  if (dateFieldValue == null || dateFieldValue == _orgMinDateTime)
                  {
                        _targetTable.Fields[DateToFieldName].Value = _orgMinDateTime;

                        return;
                  }

                  // The old span is kept: with Datum 1 Mar 10:00 and DatumBis 1 Mar 12:00, a now
                  // of 5 Mar 09:00 moves DatumBis to 5 Mar 11:00.
                  var timeDifference = dateToFieldValue - dateFieldValue;

                  // An end date before the start date throws before Datum is changed; UpdateFields
                  // catches it, so neither date is updated.
                  if (timeDifference < TimeSpan.Zero)
                  {
                        _logger.Error("DatumBis ist kleiner Datum");

                        throw new InvalidOperationException("DatumBis ist kleiner Datum");
                  }

                  if (timeDifference != null)
                  {
                        // The new end date is stored but not written here; SetDateField's Write
                        // commits it along with Datum.
                        currentDate += timeDifference.Value;
                  }

                  _targetTable.Fields[DateToFieldName].Value = currentDate;
            }

            private string GetDefaultItemName(Table targetTable, string recOid)
            {
                  string result;
                  try
                  {
                        // Throws if the link-name property is missing; the catch below then falls
                        // back to recOid.
                        var expression = (string)targetTable.Properties[Resources.DocumentLinkNameProperty].Value;

                        int reference;
                        // Only a result of exactly -1 counts as a valid expression here.
                        if (_database.Parser.CheckExpression(expression, out reference) == -1)
                        {
                              result =
                                   (string)
                                   _database.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                        .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted);

                              // An empty evaluation falls back to recOid, so the name is never
                              // empty unless recOid is.
                              if (string.IsNullOrEmpty(result))
                              {
                                    _logger.WarnFormat("Result of evaluating expression \"{0}\" is empty - returning recOid: {1}", expression, recOid);

                                    result = recOid;
                              }
                              else
                              {
                                    _logger.InfoFormat("Result of evaluating expression \"{0}\" is: \"{1}\"", expression, result);
                              }
                        }
                        else
                        {
                              _logger.WarnFormat("Expression \"{0}\" can`t be evaluated - returning recOid: {1}", expression, recOid);

                              result = recOid;
                        }
                  }
                  catch (Exception ex)
                  {
                        // Any failure, including a missing property or a non-string result, also
                        // falls back to recOid.
                        _logger.ErrorFormat("Exception while evaluating request returning recOid: {1} - {0}", ex, recOid);
                        result = recOid;
                  }

                  return result;
            }

            private bool GetDocumentStorageLocation(Table targetTable)
            {
                  // Reads the table's save-location property as a boolean, where true means the
                  // document is stored in the database.
                  return ConvertToBool(targetTable.Properties[Resources.DocumentSaveLocationProperty].Value.ToString(), false);
            }

            private void SetDocumentIntern(string emailPath, FileInfo info, Table targetTable, string field)
            {
                  try
                  {
                        if (info == null)
                        {
                              throw new NullReferenceException();
                        }

                        if (info.DirectoryName == null)
                        {
                              throw new NullReferenceException();
                        }

                        // Creates the folder for the item path if needed; the document itself is
                        // built from emailPath, not from this path.
                        if (info.Directory != null && !info.Directory.Exists)
                        {
                              Directory.CreateDirectory(info.DirectoryName);
                        }

                        // Walks four Parent levels up from the field to reach the Documents
                        // collection, creates a document from the file at emailPath and assigns it
                        // to the field.
                        targetTable.Fields[field].Value = targetTable.Fields[field].Parent.Parent.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);

                        targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);

                        _logger.InfoFormat("Mail successfully internally saved");
                  }
                  catch (Exception ex)
                  {
                        _logger.ErrorFormat("Exception while saving mail internally - aborting request: {0}", ex);

                        throw;
                  }
            }

            private void SetDocumentExtern(string emailPath, Table targetTable, string field)
            {
                  try
                  {
                        var intoDir = string.Empty;
                        // The folder is chosen in order: the evaluated expression property, then
                        // the plain path property, then the resource document folder plus the
                        // table name.
                        if (targetTable.Properties.IsItem(Resources.DocumentSavePathPropertyPrq))
                        {
                              var expression = (string)targetTable.Properties[Resources.DocumentSavePathPropertyPrq].Value;

                              intoDir =
                                   _database.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.OrgDbAnyFlds)
                                        .Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalFormatted)
                                        .ToString();
                        }

                        // An expression that evaluates to an empty string also falls through to
                        // the next option.
                        if (intoDir.Length == 0)
                        {
                              if (targetTable.Properties.IsItem(Resources.DocumentSavePathProperty))
                              {
                                    intoDir = (string)targetTable.Properties[Resources.DocumentSavePathProperty].Value;
                              }
                              else
                              {
                                    intoDir = Resources.DocumentFolder + Path.DirectorySeparatorChar + targetTable.Name;
                              }
                        }

                        // A leading ".\" is made relative to the database file's folder: with the
                        // database in C:\Data, ".\Docs" becomes "C:\Data\Docs".
                        if (intoDir.Length > 0 && intoDir.Substring(0, 2) == ".\\")
                        {
                              intoDir = intoDir.Substring(1);

                              var dir = Path.GetDirectoryName(_database.FileName);

                              intoDir = $"{dir}{intoDir}";
                        }

                        // The document is only created when the folder exists; otherwise an error
                        // is logged, nothing is thrown and the field keeps its old value.
                        if (Directory.Exists(intoDir))
                        {
                              targetTable.Fields[field].Value = targetTable.Fields[field].Parent.Parent.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);
                              targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);
                        }
                        else
                        {
                              // The success message below is still logged in this case.
                              _logger.ErrorFormat("Pfad '{0}' nicht vorhanden! SetDocumentExtern() abgebrochen.", intoDir);
                        }

                        _logger.InfoFormat("Document saved externally to: \"{0}\"", intoDir);
                  }
                  catch (Exception ex)
                  {
                        _logger.ErrorFormat("Exception while saving document externally - aborting request: {0}", ex);

                        throw;
                  }
            }

            internal void UpdateFields(bool mailWasSend)
            {
                  try
                  {
                        // Each update has its own try block, so a failure setting the date does
                        // not stop the done flag from being set; errors are only logged.
                        if (_updateDateField)
                        {
                              SetDateField();
                        }
                  }
                  catch (Exception ex)
                  {
                        _logger.Error(ex.Message);
                  }

                  // mailWasSend becomes the done flag's value, so a failed send stores false.
                  try
                  {
                        if (_updateDoneField)
                        {
                              SetDoneField(mailWasSend);
                        }
                  }
                  catch (Exception ex)
                  {
                        _logger.Error(ex.Message);
                  }
            }

            private bool GetProperyValue(string propName, bool defaultValue)
            {
                  try
                  {
                        // A user-private property takes precedence over the database-wide one.
                        if (_database.Users.CurrentUser.PrivateProperties.IsItem(propName))
                        {
                              return ConvertToBool(_database.Users.CurrentUser.PrivateProperties[propName].Value.ToString(), false);
                        }

                        // A property that exists but holds unrecognized text gives false, not
                        // defaultValue; defaultValue applies only when neither property exists or
                        // reading fails.
                        return _database.Properties.IsItem(propName) ? ConvertToBool(_database.Properties[propName].Value.ToString(), false) : defaultValue;
                  }
                  catch (Exception ex)
                  {
                        _logger.Error(ex.Message);

                        return defaultValue;
                  }
            }

            private static bool ConvertToBool(string value, bool defaultReturnValue = false)
            {
                  // Matching is case-insensitive and accepts English and German words as well as
                  // "0" and "1".
                  switch (value.ToLower())
                  {
                        case "false":
                        case "falsch":
                        case "0":
                              return false;

                        case "true":
                        case "wahr":
                        case "1":
                              return true;

                        // Any other text, including an empty string, returns the caller's
                        // fallback.
                        default:
                              return defaultReturnValue;
                  }
            }

            public void SaveTemplate(string templatePath, string tblName, string fldName, string recOid = "", Database db = null)
            {
                  Database odb;
                  // An explicit database overrides the one given to the constructor.
                  if (db != null)
                  {
                        odb = db;
                  }
                  else
                  {
                        odb = _database;
                  }

                  // A missing template file, an unknown recOid and a filled document field all log
                  // an error and return without throwing.
                  if (!File.Exists(templatePath))
                  {
                        _logger.ErrorFormat("Template not found, template {0} not saved.", templatePath);
                        return;
                  }

                  var targetTable = odb.Tables[tblName];

                  // With an empty recOid no positioning happens, so the template goes into
                  // whatever record the table is on.
                  if (!string.IsNullOrEmpty(recOid) && !targetTable.FindOid(recOid, OrgDbNavEnum.OrgDbNullNavigation))
                  {
                        _logger.ErrorFormat("RecOid not found, template {0} not saved.", templatePath);
                        return;
                  }

                  try
                  {
                        // An existing document is never replaced.
                        if (targetTable.Fields[fldName].Document != null)
                        {
                              _logger.ErrorFormat("Docfield {0} not empty, template {1} not saved.", fldName, templatePath);
                              return;
                        }

                        var incorporateDocumentIntoDatabase = GetDocumentStorageLocation(targetTable);
                        // Same storage-location rule as in Save; the internal branch commits once
                        // inside SetDocumentIntern and once more here.
                        if (incorporateDocumentIntoDatabase)
                        {
                              SetDocumentIntern(templatePath, new FileInfo(templatePath), targetTable, fldName);
                              targetTable.Write(OrgDbNavEnum.OrgDbNullNavigation);
                        }
                        else
                        {
                              SetDocumentExtern(templatePath, targetTable, fldName);
                        }
                  }
                  catch (Exception ex)
                  {
                        _logger.Error("Error while saving template into db.", ex);
                        throw;
                  }
                  finally
                  {
                        targetTable = null;
                  }
            }

            #endregion Methoden
      }
}
