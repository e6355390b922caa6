/*
 * Stores a mail file and its body in one record of a named table in the braraVio database, and can
 * stamp that record's date and done fields. Init must run first: it keeps the database, table,
 * field and record OID, reads three boolean settings, and resolves the target table. Save finds
 * the record by OID, copies the body into Memo if that field exists, puts a document created from
 * the mail path into the configured field, and writes once. UpdateFields then sets the
 * Datum/DatumBis and Erledigt fields on the same table, each in its own write, ignoring failures.
 */
using System;
using System.IO;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using Database = braraVio.Interop.DbServer.Database;

namespace braraVio.Outlook.Synchronisation.DataAccess.Providers
{
    internal class DatabaseProvider : IDatabaseProvider
    {
        #region Properties

        /// <summary>
        /// Set only by Init; every other member reads these, so calling Save or UpdateFields before
        /// Init finds them null.
        /// </summary>
        private Database _database;
        private string _tableName;
        private string _recordOid;
        private string _field;

        // 20190726 Aufwand in Einwände
        private bool _updateDateField;
        /// <summary>
        /// Both read from settings in Init with a default of true; _doneFieldValue is the value
        /// written into Erledigt, not a switch.
        /// </summary>
        private bool _updateDoneField;
        private bool _doneFieldValue;
        // 20190726 Aufwand in Einwände

        private Table _targetTable;

        // 2019-8-26: Null-Functionality  
        public bool SaveInDatabase => !string.IsNullOrWhiteSpace(_tableName) && !string.IsNullOrWhiteSpace(_field);

        /// <summary>
        /// Fields are looked up by these names, and a table lacking one simply skips the step that
        /// uses it.
        /// </summary>
        private const string DateToFieldName = "DatumBis";
        private const string DateFieldName = "Datum";
        private const string MemoFieldName = "Memo";
        private const string DoneFieldName = "Erledigt";
        /// <summary>
        /// Fallback for GetDocumentStorageLocation when the table's storage-location property is
        /// missing or not a valid bool.
        /// </summary>
        private readonly bool _saveDocumentInternally = true;

        #endregion Properties

        #region Public methods

        // 20190726 Aufwand in Einwände
        public void Init(Database db, string table, string field, string recOid)
        {
            _database = db;
            _tableName = table;
            _field = field;
            _recordOid = recOid;

            // Each setting is taken from the current user's private properties first, then the
            // database properties, else true; for example a value of "falsch" yields false.
            _updateDateField = GetProperyValue(@"OSOLC_SetDate", true);
            _updateDoneField = GetProperyValue(@"OSOLC_SetDoneField", true);
            _doneFieldValue = GetProperyValue(@"OSOLC_SetDoneFieldPrq", true);

            // An empty table name leaves _targetTable null; Save then does nothing, since it
            // needs both a table name and a field name.
            if (string.IsNullOrEmpty(table))
            {
                return;
            }

            // A non-empty table name that the database does not contain is an error, unlike an
            // empty name.
            if (!_database.Tables.IsItem(_tableName))
            {
                throw new Exception(@"Table doesn`t exists!");
            }

            _targetTable = _database.Tables[_tableName];
        }
        // 20190726 Aufwand in Einwände

        public void Save(string emailPath, string mailBody)
        {
            // Nothing is stored unless both a table name and a field name were given to Init.
            if (!SaveInDatabase)
            {
                return;
            }

            try
            {
                // The name comes from the table's link-name expression, or the record OID if that
                // fails or evaluates empty, plus the mail extension; it is a relative path and is
                // only used to create its directory.
                var info = new FileInfo($"{GetDefaultItemName(_targetTable)}{ResourcesDecoder.OutlookMailExtensionWithDot}");
                var saveInternally = GetDocumentStorageLocation(_targetTable);

                // The record must exist before any field is touched; a missing OID aborts Save
                // with no changes written.
                if (!_targetTable.FindOid(_recordOid))
                {
                    throw new RecordOidMissingException(@"Der Datensatz, in der die Mail gespeichert werden sollte, kann nicht gefunden werden.");
                }

                if (_targetTable.Fields.IsItem(MemoFieldName))
                {
                    _targetTable.Fields[MemoFieldName].Value = mailBody; // statt Dateiname(mailSubject) wird jetzt der Inhalt von MemoFeld(mailBody) in braraVio gespeichert. 
                }

                // Both branches create the document from emailPath and assign it to the configured
                // field; only the internal one first ensures the directory of info exists.
                if (saveInternally)
                {
                    SetDocumentIntern(emailPath, info, _targetTable);
                }
                else
                {
                    SetDocumentExtern(emailPath, _targetTable);
                }

                // One Write persists both the Memo and the document field together.
                _targetTable.Write();
            }
            catch (Exception)
            {
                throw;
            }
        }

        #region Einwände

        // 20190726 Aufwand in Einwände

        public void UpdateFields(bool mailWasSend)
        {
            // Separate try blocks make a failure in the date update leave the done update still
            // attempted.
            try
            {
                if (_updateDateField)
                {
                    SetDateField();
                }
            }
            catch (Exception)
            {
                // Ignore if field not exists
            }

            try
            {
                if (_updateDoneField)
                {
                    SetDoneField(_doneFieldValue);
                }
            }
            catch (Exception)
            {
                // Ignore if field not exists
            }
        }

        private void SetDoneField(bool isDone)
        {
            // Writes immediately, so the done flag is persisted independently of the date update.
            if (!_targetTable.Fields.IsItem(DoneFieldName))
            {
                return;
            }

            _targetTable.Fields[DoneFieldName].Value = isDone;
            _targetTable.Write();
        }

        private void SetDateField()
        {
            // Taken once so Datum and the shifted DatumBis use the same instant.
            var currentDate = DateTime.Now;

            if (!_targetTable.Fields.IsItem(DateFieldName))
            {
                return;
            }

            // Must run before Datum is overwritten, because it reads the old Datum to measure the
            // span.
            UpdateDateToFieldIfNecessary(currentDate);
            _targetTable.Fields[DateFieldName].Value = currentDate;

            _targetTable.Write();
        }
        
        private void UpdateDateToFieldIfNecessary(DateTime currentDate)
        {
            if (!_targetTable.Fields.IsItem(DateToFieldName))
            {
                return;
            }

            // The cast gives null when the field does not hold a DateTime.
            var dateTo = _targetTable.Fields[DateToFieldName].Value as DateTime?;

            // A DatumBis equal to the default org date counts as unset and is left as is.
            if (dateTo == Boundaries.DefaultOrgDateTime)
            {
                return;
            }

            var date = _targetTable.Fields[DateFieldName].Value as DateTime?;

            // When the old Datum is unset, DatumBis is reset to the default rather than shifted.
            if (date.Value.CheckIfDefault())
            {
                _targetTable.Fields[DateToFieldName].Value = Boundaries.DefaultOrgDateTime;
            }
            else
            {
                // The old span is kept: Datum 10:00 and DatumBis 11:30 give 1:30, so with now at
                // 14:00 DatumBis becomes 15:30. A negative span throws before Datum is set, and
                // UpdateFields swallows it, leaving both fields unchanged.
                var diff = dateTo - date;

                if (diff < TimeSpan.Zero)
                {
                    throw new InvalidOperationException(@"DatumBis ist kleiner Datum");
                }

                // diff is null when DatumBis held no DateTime; DatumBis then becomes the current
                // date.
                if (diff != null)
                {
                    currentDate = currentDate + diff.Value;
                }

                _targetTable.Fields[DateToFieldName].Value = currentDate;
            }
        }

        #endregion Einwände

        #endregion Public methods

        #region Private methods

        /// <summary>
        /// A CheckExpression result of -1 is treated as a valid expression, which is then
        /// evaluated; an invalid expression, an empty result or any exception all fall back to the
        /// record OID.
        /// </summary>
        private string GetDefaultItemName(Table targetTable)
        {
            try
            {
                var targetExpression = (string)targetTable.Properties[ResourcesDecoder.DocumentLinkNameProperty].Value;
                var fieldsInExpression = 0;

                if (_database.Parser.CheckExpression(targetExpression, out fieldsInExpression) == -1)
                {
                    string res = (string)_database.Parser.CreateRequest(targetExpression).Evaluate();

                    if (string.IsNullOrEmpty(res))
                    {
                        res = _recordOid;
                    }

                    return res;
                }
                else
                {
                    return _recordOid;
                }
            }
            catch (Exception)
            {
                return _recordOid;
            }
        }

        /// <summary>
        /// bool.Parse accepts only "true" or "false" in any case; anything else, or a missing
        /// property, yields the internal default of true.
        /// </summary>
        private bool GetDocumentStorageLocation(Table targetTable)
        {
            try
            {
                return bool.Parse((string)targetTable.Properties[ResourcesDecoder.DocumentSaveLocationProperty].Value);
            }
            catch (Exception)
            {
                return _saveDocumentInternally;
            }
        }

        private void SetDocumentIntern(string emailPath, FileInfo info, Table targetTable)
        {
            try
            {
                // These exceptions propagate out of Save to its caller.
                if (info == null)
                {
                    throw new NullReferenceException();
                }

                if (info.DirectoryName == null)
                {
                    throw new NullReferenceException();
                }

                // Creates the directory of the computed file name relative to the current
                // directory; the stored document itself is built from emailPath.
                if (info.Directory != null && !info.Directory.Exists)
                {
                    Directory.CreateDirectory(info.DirectoryName);
                }

                // Two parent levels up from the table is the object whose Documents collection
                // creates the stored document.
                var readCurrentFile = targetTable.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);
                targetTable.Fields[_field].Value = readCurrentFile;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void SetDocumentExtern(string emailPath, Table targetTable)
        {
            try
            {
                var readCurrentFile = targetTable.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);
                targetTable.Fields[_field].Value = readCurrentFile;
            }
            catch (Exception)
            {
                throw;
            }
        }

        // 20190726 Aufwand in Einwände
        private bool GetProperyValue(string propName, bool defaultValue)
        {
            // Any failure reading either property source returns the supplied default.
            try
            {
                if (_database.Users.CurrentUser.PrivateProperties.IsItem(propName))
                {
                    return ConvertToBool(_database.Users.CurrentUser.PrivateProperties[propName].Value.ToString());
                }

                return _database.Properties.IsItem(propName) ? ConvertToBool(_database.Properties[propName].Value.ToString()) : defaultValue;
            }
            catch (Exception)
            {
                // Ignore
                return defaultValue;
            }
        }

        /// <summary>
        /// Case-insensitive through ToLower and accepts English and German spellings; any
        /// unrecognised text, such as "nein", counts as true.
        /// </summary>
        private static bool ConvertToBool(string value)
        {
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

                default:
                    return true;
            }
        }

        #endregion Private methods
    }
}
