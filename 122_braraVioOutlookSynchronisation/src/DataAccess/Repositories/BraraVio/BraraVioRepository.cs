/*
 * Performs create, read, update, delete and lookup on a database-server table object, running each
 * blocking table call inside Task.Run so callers can await it. Writes go through SetFields, which
 * walks a three-column mapping (constant value, source kind, target field name) alongside the
 * record array and writes only the fields the table has and allows writing. Create and Update then
 * return the current record's ID. Find moves the table cursor onto the matching record and leaves
 * it there, which Delete relies on to remove the right row; on a miss it tries to put the cursor
 * back. GetFields builds the field list a read uses, ending with ModifiziertAm and ID.
 */
using Castle.Windsor;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Interops;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal class BraraVioRepository : OrgBaseRepository, IBraraVioRepository
    {
        public BraraVioRepository(IWindsorContainer container, IComObjectManager comObjectManager) : base(container, comObjectManager) { }

        async Task<object> IBraraVioRepository.Create(Interop.DbServer.Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                return await Task.Run(() =>
                {
                    if (token.IsCancellationRequested) return null;
                    // Starts the new record from the table's default record before the mapped
                    // fields are written over it.
                    table.Record = table.DefaultRecord;

                    // isCreate true lets Constant mappings be written; Update passes false, so
                    // constants are only applied to new rows.
                    SetFields(table, record, fieldMappings, true);
                    table.Insert();

                    // Read after Insert, so the result is the ID of the row just inserted.
                    return GetFieldValue(table, "ID");
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
        }
        async Task<T> IBraraVioRepository.Read<T>(IOrgTransformArray<T> transform, CancellationToken token)
        {
            try
            {
                return await Task.Run(() =>
                {
                    var fields = transform.OrgRead.Fields;

                    // fields is passed by ref, so the call may replace the local reference;
                    // OrgRead.Fields itself is not updated by it.
                    var records = transform.OrgRead.Table.GetValues(ref fields, transform.OrgRead.Count, transform.OrgRead.Options, transform.OrgRead.Filter);

                    // A result that is not a two-dimensional object array yields default(T)
                    // without calling the transform.
                    if (records is not object[,] list)
                        return default;

                    return transform.Process(list, token);
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Writes into whatever record the table cursor is on, so a prior Find must have positioned
        /// it; Constant mappings are not applied here.
        /// </summary>
        async Task<object> IBraraVioRepository.Update(Interop.DbServer.Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                return await Task.Run(() =>
                {
                    if (token.IsCancellationRequested) return null;

                    SetFields(table, record, fieldMappings);

                    table.Write();

                    return GetFieldValue(table, "ID");
                }, token);
            }
            catch (Exception) { throw; }
        }

        async Task<object> IBraraVioRepository.Delete(Interop.DbServer.Table table, string key, CancellationToken token, string indexName)
        {
            try
            {
                return await Task.Run(async () =>
                {
                    if (token.IsCancellationRequested) return null;

                    // Find positions the cursor on the matching row, so the ID read and the Delete
                    // below both act on that row.
                    var isExists = await ((IBraraVioRepository)this).Find(table, key, token, indexName);

                    // A miss returns null without deleting anything.
                    if (isExists.HasValue && !isExists.Value)
                        return null;

                    var deletedId = GetFieldValue(table, "ID");

                    table.Delete();

                    return deletedId;
                }, token);
            }
            catch (Exception) { throw; }
        }
        /// <summary>
        /// Reports whether key is found under indexName, leaving the cursor on the found row and
        /// restoring the previously active index afterwards.
        /// </summary>
        async Task<bool?> IBraraVioRepository.Find(Interop.DbServer.Table table, object key, CancellationToken token, string indexName)
        {
            try
            {
                return await Task.Run(() =>
                {
                    // Cancellation noticed after the work has started reports not found instead of
                    // throwing.
                    if (token.IsCancellationRequested) return false;
                    var isExists = false;

                    if (key == null) return isExists;

                    // The active index and current record ID are captured so both can be restored
                    // after searching under indexName.
                    var activeIndex = table.Indexes.ActiveIndex;

                    var recordId = GetFieldValue(table, "ID");

                    // If indexName is not an index of the table, the search runs under whichever
                    // index is already active.
                    ActivateIndex(table, indexName);

                    isExists = table.Find(key);

                    // On a hit the cursor stays on the found record; on a miss it goes to the top
                    // and, if an ID was read, is searched back to that record under the index set
                    // above.
                    if (!isExists)
                    {
                        // Table zurücksetzen
                        table.GoTop();

                        if (recordId != null)
                            table.Find(recordId);
                    }

                    // Restores the caller's index by name, after any cursor repositioning.
                    ActivateIndex(table, activeIndex.Name);

                    return isExists;
                }, token);
            }
            catch (Exception) { throw; }
        }

        /// <summary>
        /// Builds the field list for a GetValues read, one entry per mapping row in row order
        /// except Constant rows. For example rows (Default, A), (Constant, B), (ParserRequest,
        /// expr) give [field A, parser request for expr, ModifiziertAm, ID], so every read row ends
        /// with those two values.
        /// </summary>
        Array IBraraVioRepository.GetFields(Interop.DbServer.Table table, string[,] fieldMappings, bool isStartedSyncOnOutlook, int targetColumn)
        {
            var length = fieldMappings.GetLength(0);
            var fieldsList = new List<object>();

            for (var i = 0; i < length; i++)
            {
                var target = fieldMappings[i, targetColumn];
                var source = fieldMappings[i, 1];

                // The TryParse result is discarded; on failure sourceType stays
                // default(QueryType).
                _ = Enum.TryParse(source, out QueryType sourceType);

                switch (sourceType)
                {
                    case QueryType.Constant:
                        {
                            continue;
                        }
                    case QueryType.ParserRequest:
                        {
                            // The target text is compiled as a parser expression through the
                            // table's grandparent, not looked up as a field.
                            fieldsList.Add(table.Parent.Parent.Parser.CreateRequest(target));

                            break;
                        }
                    default:
                        {
                            fieldsList.Add(table.Fields[target]);

                            break;
                        }
                }
            }

            fieldsList.Add(table.Fields["ModifiziertAm"]);
            fieldsList.Add(table.Fields["ID"]);

            return fieldsList.ToArray();
        }
        /// <summary>
        /// Returns the field linking a feature table to its owner: AdressID for Adressmerkmale,
        /// AnsprechpartnerID for AnsprechpartnerMerkmale; any other table name throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        Field[] IBraraVioRepository.GetForeignKeys(Interop.DbServer.Table featureTable)
        {
            return featureTable.Name switch
            {
                "Adressmerkmale" => new[] { featureTable.Fields["AdressID"] },
                "AnsprechpartnerMerkmale" => new[] { featureTable.Fields["AnsprechpartnerID"] },
                _ => throw new ArgumentOutOfRangeException(
                    nameof(featureTable.Name),
                    featureTable.Name,
                    $"There is no implementation for the {nameof(featureTable.Name)} feature table!")
            };
        }

        /// <summary>
        /// Copies values into the current table record row by row: record[i] pairs with mapping row
        /// i, whose column 0 is a constant, column 1 the source kind and column 2 the target field
        /// name. Rows whose target is missing from the table or read-only are skipped.
        /// </summary>
        private void SetFields(Interop.DbServer.Table table, object[] record, string[,] fieldMappings, bool isCreate = false)
        {
            if (fieldMappings == null) throw new ArgumentNullException(nameof(fieldMappings));
            if (record == null) throw new ArgumentNullException(nameof(record));

            var length = fieldMappings.GetLength(0);

            for (var i = 0; i < length; i++)
            {
                var target = fieldMappings[i, 2];
                var source = fieldMappings[i, 1];

                _ = Enum.TryParse(source, out QueryType sourceType);

                // Check if the target field exists in this feature table.
                if (!table.Fields.IsItem(target))
                {
                    continue;
                }

                var field = table.Fields[target];

                if (!field.CanWrite)
                    continue;

                switch (field.Type)
                {
                    // A non-DateTime value or a date that CheckIfDefault flags clears the field
                    // instead of storing it.
                    case OrgDbFieldTypesEnum.OrgDbFieldTypeDate:
                        {
                            // Check is it null.
                            if (record[i] is not DateTime date || date.CheckIfDefault())
                            {
                                field.Value = null;
                            }
                            else
                            {
                                field.Value = date;
                            }

                            break;
                        }
                    case OrgDbFieldTypesEnum.OrgDbFieldTypeDocument:
                        {
                            SetDocument(table, record, i, target, field);

                            break;
                        }
                    // Boolean fields take only Constant mappings, and only on create: the constant
                    // "1" gives true, anything else, including unparsable text, gives false.
                    // Default and ParserRequest rows leave the field untouched.
                    case OrgDbFieldTypesEnum.OrgDbFieldTypeBoolean:
                        switch (sourceType)
                        {
                            case QueryType.Constant:
                                if (isCreate)
                                {
                                    var value = fieldMappings[i, 0];

                                    _ = int.TryParse(value, out int outcome);

                                    field.Value = outcome == 1;
                                }

                                break;
                            case QueryType.Default: continue;
                            case QueryType.ParserRequest: continue;
                        }
                        break;
                    // Other types: Constant writes the raw mapping string on create only, Default
                    // copies record[i] unchanged, and ParserRequest rows are not written.
                    default:
                        switch (sourceType)
                        {
                            case QueryType.Constant:
                                if (isCreate)
                                {
                                    field.Value = fieldMappings[i, 0];
                                }
                                break;
                            case QueryType.Default:
                                field.Value = record[i];
                                break;
                            case QueryType.ParserRequest: continue;
                        }
                        break;
                }
            }
        }
        /// <summary>
        /// Acts only when target is URL (any letter case) and the value's text is non-empty; other
        /// document fields and empty values leave the field unchanged.
        /// </summary>
        private static void SetDocument(Interop.DbServer.Table table, object[] record, int i, string target, Field field)
        {
            var value = record[i]?.ToString();

            if (!string.IsNullOrEmpty(value) &&
                string.Equals(target, "URL", StringComparison.OrdinalIgnoreCase))
            {
                if (value.StartsWith("http://") ||
                    value.StartsWith("https://"))
                {
                    // Written unless the stored document is already a URL with this LinkName.
                    if (!(field.Value is Document document && document.IsUrl && Equals(document.LinkName, value)))
                    {
                        // Skipping the write when the link already matches avoids replacing the
                        // stored document with an identical one.
                        field.Value = table.Parent.Parent.Documents.CreateLink(value);
                    }
                }
                else
                {
                    value = "http://" + value;
                    field.Value = table.Parent.Parent.Documents.CreateLink(value);
                }
            }
        }
        /// <summary>
        /// Switches only to an index the table has; an unknown name leaves the current active index
        /// in place.
        /// </summary>
        private static void ActivateIndex(Interop.DbServer.Table table, string name)
        {
            if (table.Indexes.IsItem(name))
            {
                table.Indexes.SetActiveIndex(name);
            }
        }
    }
}
