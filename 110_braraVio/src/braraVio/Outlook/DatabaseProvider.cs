/*
 * Saves a mail file and its text into one record of a database table, then updates that record's
 * date and done fields. The constructor reads three on/off settings and, only when a table name is
 * given, looks up the target table; an unknown table name throws. Save finds the record by its
 * oid, copies the body into Memo when that field exists, builds a document from the mail file,
 * stores it in the configured field, and writes the record. UpdateFields is a separate call: it
 * sets Datum (moving DatumBis along with it) and Erledigt, writing each change on its own and only
 * logging any errors.
 */
using System;
using System.IO;
using System.Reflection;
using log4net;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Properties;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook
{
	internal class DatabaseProvider
	{
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		private readonly string _field;				// Document-Feld in DB
		private readonly string _recordOid;			// Zieldatensatz, in dem die Mail gespeichert werden soll
		private readonly string _tableName;			// Zieltabelle, in dem die Mail gespeichert werden soll	
		private readonly Database _database;		// Org-Database
		private readonly Table _targetTable;		// DBServer Table
		private readonly bool _updateDateField;		// Setzt Datum-Feld aktuell = Datum
		private readonly bool _updateDoneField;		// Setzt Done-Feld
		private readonly bool _doneFieldValue;		// Wert für Done-Feld


		private const string DateToFieldName = "DatumBis";	// Enddatum/-zeit-Feld in DB
		private const string DateFieldName = "Datum";		// Datumsfeld in Tabelle
		private const string MemoFieldName = "Memo";		// MemoFeld-Name in DB
		private const string DoneFieldName = "Erledigt";	// Feld auf Erledigt 

		/// <summary>
		/// Saving is skipped unless both table and field are set, since Save needs the target
		/// table and indexes its Fields by _field.
		/// </summary>
		private bool SaveInDatabase => !string.IsNullOrWhiteSpace(_tableName) && !string.IsNullOrWhiteSpace(_field);
		/// <summary>
		/// Fallback for GetDocumentStorageLocation when the table property is missing or is not a
		/// valid boolean, so documents are stored internally by default.
		/// </summary>
		private readonly bool _saveDocumentInternally = true;
		public DatabaseProvider(Database db, string table, string field, string recOid)
		{
			_database = db;
			_tableName = table;
			_field = field;
			_recordOid = recOid;
			// GetProperyValue reads through _database, so the database must be assigned first.
			// These flags are read before the table check, so they are set even when no table is
			// given.
			_updateDateField = GetProperyValue(propName: "OSOLC_SetDate", defaultValue: true);
			_updateDoneField = GetProperyValue(propName: "OSOLC_SetDoneField", defaultValue: true);
			_doneFieldValue = GetProperyValue(propName: "OSOLC_SetDoneFieldPrq", defaultValue: true);

			if (string.IsNullOrEmpty(table))
				return;  //if we don´t want to save email in db, we need no informations in this step!

			// A non-empty name that is not among the database tables throws here. _targetTable
			// therefore stays null only when the table name is null or empty.
			if (!_database.Tables.IsItem(_tableName))
			{
				throw new Exception(message: "Table doesn`t exists!");
			}
			_targetTable = _database.Tables[_tableName];
		}

		internal void Save(string emailPath, string mailBody)
		{
			if(Log.IsDebugEnabled) Log.Debug(message: "Entering...");
			
			if (!SaveInDatabase)
			{
				if (Log.IsInfoEnabled) Log.Info(message: "Mail shall not saved in database - aborting request");
				return;
			}
			
			if (Log.IsInfoEnabled) Log.InfoFormat("Saving mail to database... path: \"{0}\"", emailPath);

			var stopwatch = DateTime.Now;

			try
			{
				// The name comes from the table's link-name expression, or falls back to the
				// record oid. The FileInfo built from it has a relative name and is used only for
				// the directory check in SetDocumentIntern.
				var targetDocumentName = GetDefaultItemName(targetTable: _targetTable);
				FileInfo fileInfo = new FileInfo(fileName: targetDocumentName + Resources.OutlookMailExtensionWithDot);

				//should the document be saved externally?
				bool saveDocumentInternally = GetDocumentStorageLocation(targetTable: _targetTable);
			
				// The record must be found before any field is assigned. If it is not found,
				// RecordOidMissingException is raised, the catch below logs it and rethrows it,
				// and nothing is written.
				if (!_targetTable.FindOid(_recordOid, OrgDbNavEnum.orgDbNavNoNavigate))
				{
					Log.FatalFormat("Unable to continue - recOid {0} not found - aborting request", _recordOid);
					throw new RecordOidMissingException("Der Datensatz, in der die Mail gespeichert werden sollte, kann nicht gefunden werden.");
				}

				// Tables without a Memo field get no body text; this is not treated as an error.
				if (_targetTable.Fields.IsItem(MemoFieldName))
				{
					_targetTable.Fields[MemoFieldName].Value = mailBody;
				}

				if (saveDocumentInternally)
				{
					SetDocumentIntern(emailPath, fileInfo, _targetTable);
				}
				else
				{
					SetDocumentExtern(emailPath, _targetTable);
				}

				// One Write commits both the Memo value and the document field together.
				_targetTable.Write();
				if (Log.IsInfoEnabled) Log.Info(saveDocumentInternally ? "Mail was successfully saved internally" : "Mail was successfully saved externally");
			}
			catch (Exception e)
			{
				Log.FatalFormat("Exception while saving mail - aborting request: {0}", e);
				// Rethrown after logging, so the duration is logged only for successful saves.
				throw;
			}
			var endTime = DateTime.Now;

			// Worked example: 15,000,000 elapsed ticks divided by 10,000,000 ticks per second
			// gives 1.5 sec.
			var duration = (double) (endTime.Ticks - stopwatch.Ticks) / 
			               TimeSpan.TicksPerSecond;
			if (Log.IsDebugEnabled) Log.DebugFormat("Duration: {0} sec", duration);
			if (Log.IsDebugEnabled) Log.Debug(message: "Leaving...");
		}

		private void SetDoneField(bool isDone)
		{
			// Check if the TargetTable has a Field with FieldName 
			if (!_targetTable.Fields.IsItem(DoneFieldName)) return;

			// Writes right away, separately from the write in SetDateField, so one update can be
			// stored even if the other fails.
			_targetTable.Fields[DoneFieldName].Value = isDone;
			_targetTable.Write();
		}

		private void SetDateField()
		{
			// Set the current DateTime as Date 
			var currentDate = DateTime.Now;

			// Check if the TargetTable has a Field with FieldName
			if (!_targetTable.Fields.IsItem(DateFieldName)) return;

			// set Datum bis field
			UpdateDateToFieldIfNecessary(currentDate);

			// Write the current DateTime in the TargetTable field
			_targetTable.Fields[DateFieldName].Value = currentDate;
			_targetTable.Write();
		}

		/// <summary>
		/// Must run before Datum is overwritten, because it reads the old Datum to work out the
		/// span to keep.
		/// </summary>
		private void UpdateDateToFieldIfNecessary(DateTime currentDate)
		{
			// Check if the TargetTable has a Field with FieldName
			if (!_targetTable.Fields.IsItem(DateToFieldName)) return;

			// The "as" cast gives null when the field does not hold a DateTime.
			var dateTo = _targetTable.Fields[DateToFieldName].Value as DateTime?;

			// A DatumBis that holds the default org date is left as it is. A null value is not
			// equal to it, so it goes on.
			if (dateTo == Boundaries.DefaultOrgDateTime) return;

			var orgDbDate = _targetTable.Fields[DateFieldName].Value as DateTime?;

			// .Value requires Datum to hold a DateTime. If Datum is the default date, DatumBis is
			// reset to the default too, so that no span is carried over.
			if (SysDateTime.CheckIfDefault(orgDbDate.Value))
			{
				_targetTable.Fields[DateToFieldName].Value = Boundaries.DefaultOrgDateTime;
			}
			else
			{
				// Keeps the old span. Example: Datum 09:00 and DatumBis 10:30 give 1:30, so with a
				// current time of 14:00 DatumBis becomes 15:30. A negative span throws before
				// Datum is written, and UpdateFields only logs it.
				var dateToOrgDbtimeSpan = dateTo - orgDbDate;
				if (dateToOrgDbtimeSpan < TimeSpan.Zero)
					throw new InvalidOperationException(message: "DatumBis ist kleiner Datum");

				// A null DatumBis gives no span, so DatumBis is set to the current time itself.
				if (dateToOrgDbtimeSpan.HasValue)
					currentDate += dateToOrgDbtimeSpan.Value;

				// Write the corrected DateTime in the TargetTable field
				_targetTable.Fields[DateToFieldName].Value = currentDate;
			}
		}

		private string GetDefaultItemName(Table targetTable)
		{
			if (Log.IsDebugEnabled) Log.Debug(message: "Entering...");
			try
			{
				var expression = (string) targetTable.Properties[Resources.DocumentLinkNameProperty].Value;
				// Only a check result of -1 leads to evaluation. Any other result, an empty
				// evaluation result, or any exception returns the record oid instead, so this
				// method does not throw.
				if (_database.Parser.CheckExpression(expression, out _) == -1)
				{
					var targetDocumentName = (string) _database.Parser.CreateRequest(expression, OrgDbCreateRequestEnum.orgDbNone)
						.Evaluate(Mode: OrgDbFieldEvalModesEnum.orgDbFetchValue);
					
					if (string.IsNullOrEmpty(targetDocumentName))
					{
						if (Log.IsWarnEnabled) Log.WarnFormat("Result of evaluating expression \"{0}\" is empty - returning recOid: {1}", expression, _recordOid);
						targetDocumentName = _recordOid;
					}
					else
					{
						if (Log.IsInfoEnabled) Log.InfoFormat("Result of evaluating expression \"{0}\" is: \"{1}\"", expression, targetDocumentName);
					}
					return targetDocumentName;
				}

				if (Log.IsWarnEnabled) Log.WarnFormat("Expression \"{0}\" can`t be evaluated - returning recOid: {1}", expression, _recordOid);
				return _recordOid;
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.ErrorFormat("Exception while evaluating request returning recOid: {1} - {0}", e, _recordOid);
				return _recordOid;
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug(message: "Leaving...");
			}
		}

		private bool GetDocumentStorageLocation(Table targetTable)
		{
			if (Log.IsDebugEnabled) Log.Debug(message: "Entering...");
			try
			{
				// bool.Parse accepts "true" or "false" in any case. Any other text, or a missing
				// property, falls back to internal storage.
				return bool.Parse((string) targetTable.Properties[Resources.DocumentSaveLocationProperty].Value);
			}
			catch (Exception)
			{
				return _saveDocumentInternally;
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug(message: "Leaving...");
			}
		}

		private void SetDocumentIntern(string emailPath, FileInfo info, _Table targetTable)
		{
			if (Log.IsDebugEnabled) Log.Debug(message: "Entering...");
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

				// Creates the directory of the relative file name when it does not exist yet. A
				// null FileInfo or DirectoryName fails before any document is created.
				if (info.Directory is {Exists: false}) 
					Directory.CreateDirectory(info.DirectoryName);

				// The document is built from the mail file through the table's grandparent's
				// Documents collection and then assigned to the configured field. The record is
				// written later by Save.
				var document = targetTable.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);

				targetTable.Fields[_field].Value = document;
				
				if (Log.IsInfoEnabled) Log.InfoFormat("Mail successfully internally saved");
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.ErrorFormat("Exception while saving mail internally - aborting request: {0}", e);
				throw;
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug(message: "Leaving...");
			}
		}

		private void SetDocumentExtern(string emailPath, _Table targetTable)
		{
			if (Log.IsDebugEnabled) Log.Debug(message: "Entering...");
			try
			{
				string externalDocSavePath;
				
				// The table property takes priority. Otherwise the path is the document folder
				// plus the table name; here it appears only in the log message.
				if (targetTable.Properties.IsItem(Resources.DocumentSavePathProperty))
				{
					externalDocSavePath = (string) targetTable.Properties[Resources.DocumentSavePathProperty].Value;
				}
				else
				{
					externalDocSavePath = Resources.DocumentFolder + Path.DirectorySeparatorChar + targetTable.Name;
				}

				// The document is created and assigned exactly as in SetDocumentIntern.
				var document = targetTable.Parent.Parent.Documents.CreateDocumentFromTemplate(emailPath);
				
				targetTable.Fields[_field].Value = document;
				
				if (Log.IsInfoEnabled) Log.InfoFormat("Document saved externally to: \"{0}\"", externalDocSavePath);
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.ErrorFormat("Exception while saving document externally - aborting request: {0}", e);
				throw;
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug(message: "Leaving...");
			}
		}

		// Setzt Datum, Done-Feld
		internal void UpdateFields(bool mailWasSend)
		{
			if (Log.IsDebugEnabled) Log.Debug("Entering");

			// Separate try blocks, so a failed date update still lets the done field be set.
			try
			{
				if (_updateDateField)
				{
					SetDateField();
				}
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.Error(e.Message);
			}

			try
			{
				if (_updateDoneField)
				{
					SetDoneField(_doneFieldValue);
				}
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.Error(e.Message);
			}
			finally
			{
				if (Log.IsDebugEnabled) Log.Debug("Leaving...");
			}
		}

		/// <summary>
		/// Liest die privaten Prop aus und sollte diese leer sein aus Database.Properties
		/// </summary>
		/// <param name="propName">Der zu suchende Property</param>
		/// <param name="defaultValue">Wert der Rückgabe, falls keine Prop gefunden wird</param>
		/// <returns>Datenfelder Werte</returns>
		private bool GetProperyValue(string propName, bool defaultValue)
		{
			try
			{
				// A user's private property overrides the database-wide one. If neither exists, or
				// reading fails, defaultValue is returned.
				if (_database.Users.CurrentUser.PrivateProperties.IsItem(propName))
				{
					return ConvertToBool(_database.Users.CurrentUser.PrivateProperties[propName].Value.ToString());
				}
				return _database.Properties.IsItem(propName) ? ConvertToBool(_database.Properties[propName].Value.ToString()) : defaultValue;
			}
			catch (Exception e)
			{
				if (Log.IsErrorEnabled) Log.Error(e.Message);
				return defaultValue;
			}
		}

		private static bool ConvertToBool(string value)
		{
			// Case-insensitive. "false", "falsch" and "0" give false. Every other text, even an
			// empty one, gives true: "FALSCH" gives false, "nein" gives true.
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
	}
}
