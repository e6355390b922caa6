/*
 * Extensions on database Table objects. They wrap the record-label parser request, ask the shared
 * StructuredTableProvider about import branches, and write a name-to-value map into a table's
 * fields. WriteValues does not throw for unknown or read-only field names; it records each one as
 * a Warning in its result and logs it.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using log4net;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing
{
	public static class TableExtensions
	{
		static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Gibt BestimmtFeld-Parser-Abfragen des DMS Servers zurück
		/// </summary>
		public static bool TryGetQueryFields(this Table table, out IList<object> fields)
		{
			if (table == null) throw new ArgumentNullException("table");

			// Always returns true with a one-element list holding the record label parser request;
			// the only failure path is a null table.
			fields = new List<object>();

			var parserRequest = table.GetRecordLabelPrq();
			fields.Add(parserRequest);

			return true;
		}

		public static bool IsImportBranchTable(this Table table)
		{
			// The provider is resolved through the service locator, so the answer comes from
			// whatever snapshot it last took.
			var tables = ServiceLocator.Current.GetInstance<StructuredTableProvider>();
			return tables.IsImportBranchTable(table.Name);
		}

		public static WriteProcedureResult WriteValues(this Table table, IDictionary<string, object> values, bool setDocument = true)
		{
			if (values == null)
			{
				Log.Debug("argumentnullexception will be thrown \"values\"");
				throw new ArgumentNullException("values");
			}

			var result = new WriteProcedureResult();

			// Each key/value pair is handled on its own, and a return inside the lambda skips only
			// that pair.
			values.ForEach(x =>
				{
					if (!table.Fields.IsItem(x.Key))
					{
						var message = string.Format("Die Tabelle '{0}' besitzt kein Feld mit dem Namen {1}. Zuordnung " +
													"wird ignoriert.", table.Name, x.Key);
						result.Warnings.Add(new Warning(message));
						Log.Warn(message);
						return;
					}

					var field = table.Fields[x.Key];
					if (!field.CanWrite)
					{
						var message = string.Format("Zugriff verweigert. Die besitzen keine Berechtigung zum Beschreiben " +
													"des Feldes '{0}'", field.Name);
						result.Warnings.Add(new Warning(message));
						Log.Warn(message);
					}
					else if (field.Type == OrgDbFieldTypesEnum.odbDocument)
					{
						// Document fields are left untouched when setDocument is false; a value
						// that is not a Document is skipped without a warning.
						if (!setDocument) return;

						var document = x.Value as Contracts.Document;
						if (document != null) field.SetDocument(document.Filename, document.Bytes);
					}
					else table.Fields[x.Key].Value = x.Value;
				});

			return result;
		}
	}
}
