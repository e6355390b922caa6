/*
 * Extension methods on a DbServer Table for writing field values, creating records, locating
 * linked documents, and building parser requests for record labels and record types. Expressions
 * come from table properties, are checked with the parser of table.Parent.Parent, compiled into
 * ParserRequest objects and evaluated in last-updated mode. Missing or invalid expressions fall
 * back to a constant path, the first field, or a quoted default text. The document Get methods
 * turn a failed Try call into an ApplicationException.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Utilities.IO;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgTable
    {
        /// <summary>
        /// Returns true whenever table is non-null, with a one-element list holding the record
        /// label request; a null table throws.
        /// </summary>
        public static bool TryGetQueryFields(this Table table, out IList<object> fields)
        {
            if (table == null)
            {
                throw new ArgumentNullException(nameof(table));
            }

            fields = new List<object>();
            ParserRequest recordLabelPrq = table.GetRecordLabelPrq();
            fields.Add(recordLabelPrq);
            return true;
        }

        /// <summary>
        /// Handles each entry independently: an unknown or read-only field adds a warning and moves
        /// on to the next entry. A document field takes only IDocument values through SetDocument,
        /// ignores other values, and is skipped entirely when setDocument is false.
        /// </summary>
        public static List<IWarning> WriteValues(this Table table, IDictionary<string, object> values, IInstanceFactory factory, bool setDocument = true)
        {
            if (values == null)
            {
                throw new ArgumentNullException(nameof(values));
            }

            var errors = new List<IWarning>();
            values.ForEach(x =>
            {
                // property not found warning and continue
                if (!table.Fields.IsItem(x.Key))
                {
                    string msg = string.Format("Die Tabelle '{0}' besitzt kein Feld mit dem Namen {1}. Zuordnung wird ignoriert.", table.Name, x.Key);
                    var warning = factory.Create<IWarning>();
                    warning.Init(msg);
                    errors.Add(warning);
                    return;
                }

                // no write access warning and continue
                Field field = table.Fields[x.Key];
                if (!field.CanWrite)
                {
                    string msg = string.Format("Zugriff verweigert. Die besitzen keine Berechtigung zum Beschreiben des Feldes '{0}'", field.Name);
                    var warning = factory.Create<IWarning>();
                    warning.Init(msg);
                    errors.Add(warning);
                    return;
                }

                if (field.Type == OrgDbFieldTypesEnum.DocumentFieldType)
                {
                    if (!setDocument)
                    {
                        return;
                    }

                    if (x.Value is IDocument doc)
                    {
                        field.SetDocument(doc.Filename, doc.Bytes);
                    }
                }
                else
                {
                    object value = x.Value;
                    // Array values are stored as one semicolon-joined string; for example, {"a",
                    // "b"} becomes "a;b".
                    if (value is Array array)
                    {
                        value = string.Join(";", array.Cast<object>());
                    }

                    table.Fields[x.Key].Value = value;
                }
            });

            return errors;
        }

        /// <summary>
        /// Assigns the table's default record as its current record, passing it through Infuse of a
        /// COM release pool that is disposed right after the assignment.
        /// </summary>
        public static void CreateRecord(this Table table, IInstanceFactory factory)
        {
            using (var comPool = factory.Create<IComReleasePool>())
            {
                var recordArray = comPool.Infuse(table.DefaultRecord);
                table.Record = recordArray;
            }
        }

        public static SaveLocations GetDocumentSaveLocation(this Table table)
        {
            // Only text that bool.TryParse accepts as true selects the database. A property
            // holding bool true reads as "True" and also selects it, while a missing property or
            // "Wahr" gives the file system.
            table.Properties.TryReadProperty("SaveDocumentInDatabase", out string saveLocationValue);

            if (!bool.TryParse(saveLocationValue, out bool shouldSaveInDb))
            {
                shouldSaveInDb = false; // standard behaviour: save doc as file in filesystem
            }

            return shouldSaveInDb ? SaveLocations.Database : SaveLocations.FileSystem;
        }

        /// <summary>
        /// Returns the evaluated name, which can be null when the evaluation does not produce a
        /// string; the method throws only when the Try variant fails.
        /// </summary>
        public static string GetExternalDocumentName(this Table table)
        {
            if (TryGetExternalDocumentNameWithoutExtension(table, out string value))
            {
                return value;
            }

            throw new ApplicationException("Unable to determine file name. Property OrgDataLinkedDocDefaultFilePrq is not set or valid.");
        }

        public static bool TryGetExternalDocumentNameWithoutExtension(this Table table, out string name)
        {
            try
            {
                Parser parser = table.Parent.Parent.Parser;

                string prqExpr;
                // Accepts the expression when CheckExpression returns less than 1.
                // GetRecordLabelPrq and GetRecordTypePrq accept only -1, and
                // TryGetExternalDocumentPathByRequest accepts any negative value.
                if (table.Properties.TryReadProperty("OrgDataLinkedDocDefaultFilePrq", out prqExpr)
                   && parser.CheckExpression(prqExpr, out int posErr) < 1)

                {
                    ParserRequest prq = parser.CreateRequest(prqExpr, OrgDbCreateRequestEnum.OrgDbCreateRequestCompile);
                    name = prq.Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalModeLastUpdated) as string;
                    return true;
                }

                name = string.Empty;
                return false;
            }
            catch (Exception)
            {
                name = string.Empty;
                return false;
            }
        }

        /// <summary>
        /// Resolves the directory and creates it if absent, then appends the evaluated name without
        /// adding an extension; for example, path Docs and name Offer give Docs\Offer. Path.Combine
        /// throws if the name is null, and the result is Unicode-normalized before it is returned.
        /// </summary>
        public static string GetExternalDocumentFullnameWithoutExtension(this Table table)
        {
            try
            {
                string path = string.Empty;
                if (!TryGetExternalDocumentPath(table, out path))
                {
                    throw new ApplicationException("No valid external document path found. Check table properties OrgDataLinkedDocDefaultPathPrq and/or OrgDataLinkedDocDefaultPath.");
                }

                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                if (!TryGetExternalDocumentNameWithoutExtension(table, out string file))
                {
                    throw new ApplicationException("No valid external document name found. Check table property OrgDataLinkedDocDefaultFilePrq.");
                }

                return Path.Combine(path, file).Normalize();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Prefers the evaluated OrgDataLinkedDocDefaultPathPrq expression and falls back to the
        /// constant OrgDataLinkedDocDefaultPath. A non-empty result is mapped with
        /// OrgDatabase.MapPathToDatabase and passed to PathUtils.EnsureDirectoryExistence; any
        /// exception on the way yields false with an empty path.
        /// </summary>
        public static bool TryGetExternalDocumentPath(this Table table, out string path)
        {
            try
            {
                Database database = table.Parent.Parent;
                Parser parser = database.Parser;

                if (!table.TryGetExternalDocumentPathByRequest(out path))
                {
                    table.TryGetExternalDocumentPathByConstant(out path);
                }


                if (string.IsNullOrEmpty(path))
                {
                    path = string.Empty;
                    return false;
                }

                path = OrgDatabase.MapPathToDatabase(database, path);

                PathUtils.EnsureDirectoryExistence(path);

                return true;
            }
            catch (Exception)
            {
                path = string.Empty;
                return false;
            }
        }

        public static string GetExternalDocumentPath(this Table table)
        {
            if (!table.TryGetExternalDocumentPath(out string path))
            {
                throw new ApplicationException("Unable to determine file path. Neither property OrgDataLinkedDocDefaultPathPrq, nor property OrgDataLinkedDocDefaultPath is set or valid.");
            }
            return path;
        }

        /// <summary>
        /// Returns null if the label request evaluates to something other than a string.
        /// </summary>
        public static string GetRecordLabel(this Table table)
        {
            ParserRequest prq = table.GetRecordLabelPrq();
            return prq.Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalModeLastUpdated) as string;
        }

        public static ParserRequest GetRecordLabelPrq(this Table table)
        {
            string recordLabelPrqExpr = string.Empty;
            Parser parser = table.Parent.Parent.Parser;

            // Without ItemExpression the expression is still empty at this point, so the fail-safe
            // first-field request is returned.
            if (!table.Properties.IsItem("ItemExpression"))
            {
                return string.IsNullOrEmpty(recordLabelPrqExpr)
                    ? GetFailSafeRecordLabelPrq(table) /* Property not set - fall back to first field*/
                    : parser.CreateRequest(recordLabelPrqExpr, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
            }

            recordLabelPrqExpr = table.Properties["ItemExpression"].Value as string;
            // Any CheckExpression result other than -1 discards ItemExpression in favour of the
            // fail-safe request.
            if (parser.CheckExpression(recordLabelPrqExpr, out int posErr) != -1)
            {
                recordLabelPrqExpr = string.Empty;
            }
            return string.IsNullOrEmpty(recordLabelPrqExpr)
                ? GetFailSafeRecordLabelPrq(table)
                : parser.CreateRequest(recordLabelPrqExpr, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
        }

        public static ParserRequest GetFailSafeRecordLabelPrq(this Table table)
        {
            Parser parser = table.Parent.Parent.Parser;

            string recordLabelPrqExpr;
            if (table.Fields.Count > 0)
            {
                // For example, table Contacts whose first field is Name gives Contacts->Name; a
                // table with no fields gets an empty-text literal.
                recordLabelPrqExpr = table.Name + "->" + table.Fields[0].Name;
            }
            else
            {
                recordLabelPrqExpr = "\"\"";
            }
            return parser.CreateRequest(recordLabelPrqExpr, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
        }

        public static string GetRecordType(this Table table, string defaultValue = "Datensatz")
        {
            ParserRequest prq = table.GetRecordTypePrq(defaultValue);
            return prq.Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalModeLastUpdated) as string;
        }

        /// <summary>
        /// When ItemNamePrq exists, ItemName is never consulted, so an ItemNamePrq that fails the
        /// check drops straight to the quoted default. A null ItemName yields the empty literal "",
        /// which is not empty as a string, so the label becomes empty text rather than the default.
        /// </summary>
        public static ParserRequest GetRecordTypePrq(this Table table, string defaultValue = "Datensatz")
        {
            string exprPrq = string.Empty;
            Parser parser = table.Parent.Parent.Parser;
            if (table.Properties.IsItem("ItemNamePrq"))
            {
                exprPrq = table.Properties["ItemNamePrq"].Value as string;
                if (parser.CheckExpression(exprPrq, out int posErr) != -1)
                {
                    exprPrq = string.Empty;
                }
            }
            else if (table.Properties.IsItem("ItemName"))
            {
                exprPrq = "\"" + table.Properties["ItemName"].Value?.ToString() + "\"";
            }

            if (string.IsNullOrEmpty(exprPrq))
            {
                exprPrq = "\"" + defaultValue + "\"";
            }

            return parser.CreateRequest(exprPrq, OrgDbCreateRequestEnum.OrgDbCreateRequestClassical);
        }

        private static bool TryGetExternalDocumentPathByConstant(this Table table, out string path)
        {
            // Returns the constant unchanged; mapping to the database happens in
            // TryGetExternalDocumentPath.
            table.Properties.TryReadProperty("OrgDataLinkedDocDefaultPath", out string constantPath);
            if (string.IsNullOrEmpty(constantPath))
            {
                path = string.Empty;
                return false;
            }

            path = constantPath;
            return true;
        }

        private static bool TryGetExternalDocumentPathByRequest(this Table table, out string path)
        {
            Parser parser = table.Parent.Parent.Parser;
            // Fails when the property is missing or empty, when CheckExpression returns 0 or more,
            // or when evaluation gives an empty or non-string result.
            if (!table.Properties.TryReadProperty("OrgDataLinkedDocDefaultPathPrq", out string prqExpr) || string.IsNullOrEmpty(prqExpr))
            {
                path = string.Empty;
                return false;
            }

            if (parser.CheckExpression(prqExpr, out int posErr) >= 0)
            {
                path = string.Empty;
                return false;
            }

            ParserRequest prq = parser.CreateRequest(prqExpr, OrgDbCreateRequestEnum.OrgDbCreateRequestCompile);
            path = prq.Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalModeLastUpdated) as string ?? string.Empty;
            return !string.IsNullOrEmpty(path);
        }
    }
}
