/*
 * Wraps table operations of the DbServer interop layer in asynchronous calls: Create, Read, Update
 * and both deletes run their COM work inside Task.Run and check the cancellation token before
 * touching the table. Create and Update copy a record into the table's current record through
 * SetFields, driven by a mapping array whose rows give a source name, a query type and a target
 * field, and then return the ID field. The two delete paths share one semaphore, so their
 * search-and-delete sequences do not overlap. Find saves and restores the table's active index
 * around its search. GetTable and GetParserRequest pass the COM objects they obtain through the
 * release pool's Infuse.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// Implements the ALTE SERVER Interface
    /// </summary>
    /// <remarks>
    /// This Class is the only Class that should work with
    /// database queries
    /// this prevent Race Condition that breaks the application
    /// </remarks>
    internal class BraraVioRepository : BraraVioBaseRepository, IBraraVioRepository
    {
        /// <summary>
        /// The initial count of one lets only one Delete or DeleteOId at a time per repository
        /// instance run its find-then-delete sequence on the table cursor.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public BraraVioRepository(IComReleasePool comReleaseObjectManager) : base(comReleaseObjectManager)
        {
            _semaphore = new SemaphoreSlim(1);
        }

        #region IBraraVioRepository Implementation

        /// <inheritdoc />
        async Task<object> IBraraVioRepository.Create(Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {


            try
            {

                // Passing the token to Task.Run can cancel the task before the delegate starts,
                // and then the await throws; the check inside the delegate returns null only when
                // cancellation is seen once it is running.
                object rVal = await Task.Run(new Func<object>(delegate
                {
                    if (token.IsCancellationRequested)
                    {
                        return null;
                    }
                    // Loading the default record before SetFields means any field that SetFields
                    // skips keeps its default, such as missing, read-only or Expression rows. ID
                    // is read after Insert, so the returned value is the new row's key as the
                    // table reports it.
                    Array defaultRecord = table.get_DefaultRecord(false);
                    table.Record = defaultRecord;
                    SetFields(table, record, fieldMappings, true);
                    table.Insert();
                    return GetFieldValue(table, "ID");
                }), token);
                return rVal;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <inheritdoc />
        async Task<T> IBraraVioRepository.Read<T>(IOrgTransformArray<T> transform, CancellationToken token)
        {
            try
            {
                return await Task.Run(() =>
                {
                    // OrgRead supplies the table, fields, count, options and filter. The as-cast
                    // yields null both when GetValues returns null and when it returns something
                    // other than a two-dimensional object array, and either way default(T) is
                    // returned without calling Process.
                    object[,] Values = transform.OrgRead.Table.GetValues(transform.OrgRead.Fields, transform.OrgRead.Count, transform.OrgRead.Options, transform.OrgRead.Filter) as object[,];
                    if (Values == null)
                    {
                        return default;
                    }
                    return transform.Process(Values, token);
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <inheritdoc />
        async Task<object> IBraraVioRepository.Update(Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                return await Task.Run(() =>
                {
                    if (token.IsCancellationRequested)
                    {
                        return null;
                    }
                    // Unlike Create, this writes into whichever record the table is currently
                    // positioned on, with isCreate false, so Format rows are not written.
                    SetFields(table, record, fieldMappings);
                    table.Write();
                    return GetFieldValue(table, "ID");
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <inheritdoc />
        async Task<object> IBraraVioRepository.Delete(Table table, string key, CancellationToken token, string indexName)
        {
            // Set only inside the delegate, after WaitAsync succeeds. The finally block runs after
            // the awaited task ends, so the semaphore is released only when it was actually taken,
            // and not when the wait was cancelled.
            bool acquired = false;
            try
            {
                return await Task.Run<object>(async () =>
                {
                    // CanDeleteRecord is checked before waiting, so a table that does not allow
                    // deletion returns null without taking the semaphore.
                    if (token.IsCancellationRequested || !table.CanDeleteRecord)
                    {
                        return null;
                    }
                    await _semaphore.WaitAsync(token);
                    acquired = true;
                    // When Find reports no match, nothing is deleted and null is returned. On a
                    // match the cursor stays on the found record, so ID is read from it and Delete
                    // removes it.
                    var found = await Find(table, key, token, indexName);
                    if (found.HasValue && !found.Value)
                    {
                        return null;
                    }
                    // ID is read before Delete so the caller gets the key of the removed record.
                    object primaryKeyValue = GetFieldValue(table, "ID");
                    table.Delete();
                    return primaryKeyValue;
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                if (acquired)
                {
                    _semaphore.Release();
                }
            }
        }

        /// <inheritdoc />
        async Task<object> IBraraVioRepository.DeleteOId(Table table, string key, CancellationToken token)
        {
            bool acquired = false;
            try
            {
                return await Task.Run<object>(async () =>
                {
                    if (token.IsCancellationRequested || !table.CanDeleteRecord)
                    {
                        return null;
                    }
                    await _semaphore.WaitAsync(token);
                    acquired = true;
                    // Same locking and release rule as Delete, but the record is located by
                    // FindOid with oDBnvFIND_FIRST and the active index is left unchanged.
                    if (!table.FindOid(key, OrgDbNavEnum.oDBnvFIND_FIRST))
                    {
                        return null;
                    }
                    object primaryKeyValue = GetFieldValue(table, "ID");
                    table.Delete();
                    return primaryKeyValue;
                }, token);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                if (acquired)
                {
                    _semaphore.Release();
                }
            }
        }

        /// <inheritdoc />
        Array IBraraVioRepository.GetFields(Table table, string[,] fieldMappings, int targetColumn)
        {
            // Each mapping row is read by index: column 1 holds the query type, and targetColumn
            // selects which column names the table field or expression.
            int mapLength = fieldMappings.GetLength(dimension: 0);
            var fields = new List<object>();
            for (var i = 0; i < mapLength; i++)
            {
                string alteFieldName = fieldMappings[i, targetColumn];
                // Text that fails to parse leaves queryType at the enum's zero value.
                _ = Enum.TryParse(fieldMappings[i, 1], out QueryType queryType);
                switch (queryType)
                {
                    // Format rows add nothing. Expression rows are checked by the parser reached
                    // through table.Parent.Parent, where any result other than -1 throws, and are
                    // then added as a parser request instead of a field.
                    case QueryType.Format:
                        continue;
                    case QueryType.Expression:
                        if (table.Parent.Parent.Parser.CheckExpression(alteFieldName, out var _) != -1)
                        {
                            throw new Exception("Der in der Tabelle " + table.Name + " konfigurierte Ausdruck \"" + alteFieldName + "\" ist fehlerhaft.");
                        }
                        fields.Add(table.Parent.Parent.Parser.CreateRequest(alteFieldName));
                        continue;
                }

                // Every remaining row must name an existing field, otherwise the whole call
                // throws.
                if (!table.Fields.IsItem(alteFieldName))
                {
                    throw new Exception("Das Feld " + alteFieldName + " ist in der Tabelle " + table.Name + " nicht vorhanden.");
                }
                fields.Add(table.Fields[alteFieldName]);
            }

            // ModifiziertAm and ID are appended after the mapped entries, giving one entry per
            // non-Format row plus two, with ID last. For example, three rows including one Format
            // row give four entries: ModifiziertAm at index 2 and ID at index 3.
            if (!table.Fields.IsItem("ModifiziertAm"))
            {
                throw new Exception("Das Feld ModifiziertAm ist in der Tabelle " + table.Name + " nicht vorhanden.");
            }
            fields.Add(table.Fields["ModifiziertAm"]);
            if (!table.Fields.IsItem("ID"))
            {
                throw new Exception("Das Feld ID ist in der Tabelle " + table.Name + " nicht vorhanden.");
            }
            fields.Add(table.Fields["ID"]);

            return fields.ToArray();
        }

        /// <inheritdoc />
        Field[] IBraraVioRepository.GetForeignKeys(Table featureTable)
        {
            // Only these two feature table names map to a foreign-key field; any other name throws
            // ArgumentOutOfRangeException.
            return featureTable.Name switch
            {
                "Adressmerkmale" => new Field[1] { featureTable.Fields["AdressID"] },
                "AnsprechpartnerMerkmale" => new Field[1] { featureTable.Fields["AnsprechpartnerID"] },
                _ => throw new ArgumentOutOfRangeException("Name", featureTable.Name, "There is no implementation for the Name feature table!"),
            };
        }

        /// <inheritdoc />
        Table IBraraVioRepository.GetTable(string tableName)
        {
            // Reads from the Database property, so that property must be set before the call. The
            // table found is passed through Infuse, and its result is returned.
            Tables tables = Database.Tables;
            Table obj = tables[tableName];
            return ComReleaseObjectManager.Infuse(obj);
        }

        /// <inheritdoc />
        ParserRequest IBraraVioRepository.GetParserRequest(string expression)
        {
            var parser = Database.Parser;
            // The request is created with oDBcrFIELD and, as in GetTable, goes through Infuse
            // before being returned.
            return ComReleaseObjectManager.Infuse(parser.CreateRequest(expression, OrgDbCreateRequestEnum.oDBcrFIELD));
        }

        #endregion

        #region Helpers

        public virtual async Task<bool?> Find(Table table, object key, CancellationToken token, string indexName)
        {
            bool found = await Task.Run<bool>(() =>
            {
                // Returns false when cancellation is seen inside the delegate and when key is
                // null, in both cases without touching the index or the cursor.
                if (token.IsCancellationRequested)
                {
                    return default;
                }

                var retVal = default(bool);
                if (key == null)
                {
                    return retVal;
                }

                // The active index and the current record's ID are saved first. If indexName is
                // not an index of the table, ActivateIndex does nothing and the search runs on the
                // current index.
                var oldActiveIndex = table.Indexes.ActiveIndex;
                var primaryKeyValue = GetFieldValue(table, "ID");
                ActivateIndex(table, indexName);
                retVal = table.Find(key);

                // On a miss the cursor moves to the top. Then, if the saved ID is neither null nor
                // an empty string, it is searched for so the cursor can land back on the
                // previously current record.
                if (!retVal)
                {
                    table.GoTop(OrgDbNavEnum.oDBnvDEFAULT);
                    if (!(primaryKeyValue is null) && !object.Equals(primaryKeyValue, string.Empty))
                    {
                        table.Find(primaryKeyValue);
                    }
                }
                // The saved index is reactivated by name after both a hit and a miss.
                ActivateIndex(table, oldActiveIndex.Name);
                return retVal;

            }, token);
            return found;
        }



        /// <summary>
        /// A field the table lacks gives null instead of an exception, so reading ID from a table
        /// without that field returns null.
        /// </summary>
        public virtual object GetFieldValue(Table table, string fieldName)
        {
            if (table.Fields.IsItem(fieldName))
            {

                return table.Fields[fieldName].Value;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Mapping row i pairs with record[i], so record needs at least as many entries as there
        /// are rows. Column 0 holds the source name, or for Format rows the constant to write;
        /// column 1 holds the query type; column 2 holds the target field. Rows whose target is
        /// missing or not writable are skipped.
        /// </summary>
        private void SetFields(Table table, object[] record, string[,] fieldMappings, bool isCreate = false)
        {



            if (fieldMappings is null)
            {
                throw new ArgumentNullException(nameof(fieldMappings));
            }

            if (record is null)
            {
                throw new ArgumentNullException(nameof(record));
            }

            int length = fieldMappings.GetLength(dimension: 0);
            for (var i = 0; i < length; i++)
            {
                string outLookField = fieldMappings[i, 0];
                string alteField = fieldMappings[i, 2];
                _ = Enum.TryParse(fieldMappings[i, 1], out QueryType queryType);

                if (table.Fields.IsItem(alteField))
                {
                    Field alteFieldObject = table.Fields[alteField];
                    if (alteFieldObject.CanWrite)
                    {
                        // Date, document and yes/no fields are handled by field type and then
                        // continue, bypassing the query-type switch below.
                        switch (alteFieldObject.Type)
                        {
                            case OrgDbFieldTypesEnum.oDBftDATE:

                                {

                                    // A DateTime that SysDateTime.CheckIfDefault does not treat as
                                    // default is stored; null, non-date values and default dates
                                    // clear the field.
                                    if (record[i] is DateTime time)
                                    {
                                        if (!SysDateTime.CheckIfDefault(time))
                                        {
                                            alteFieldObject.Value = time;
                                            continue;
                                        }
                                    }
                                    alteFieldObject.Value = null;

                                    continue;
                                }
                            case OrgDbFieldTypesEnum.oDBftDOCUMENT:
                                SetDocument(table, record, i, alteField, alteFieldObject);
                                continue;
                            case OrgDbFieldTypesEnum.oDBftYESNO:
                                // A yes/no field is written only for Format rows during create.
                                // Column 0 parsed as an integer gives true only for 1, so "1"
                                // becomes true while "0", "yes" or an empty string become false.
                                switch (queryType)
                                {
                                    case QueryType.Default:
                                        break;
                                    case QueryType.Expression:
                                        break;
                                    case QueryType.Format:
                                        {
                                            if (!isCreate)
                                            {
                                                break;
                                            }
                                            string s = fieldMappings[i, 0];
                                            alteFieldObject.Value = int.TryParse(s, out var num) && num == 1;
                                            break;
                                        }
                                    default:
                                        break;
                                }
                                continue;
                        }

                        // For all other field types, Expression rows are not written, Format rows
                        // write the column 0 text on create only, and Default rows copy record[i].
                        // Any other query type writes nothing.
                        switch (queryType)
                        {
                            case QueryType.Expression:
                                break;
                            case QueryType.Format:
                                if (!isCreate)
                                {
                                    break;
                                }
                                alteFieldObject.Value = fieldMappings[i, 0];
                                break;
                            case QueryType.Default:
                                {
                                    object value = record[i];
                                    // Array values are flattened into one semicolon-joined string;
                                    // for example, {"a","b"} becomes "a;b".
                                    if (value is Array Entries)
                                    {
                                        value = string.Join(";", Entries.Cast<object>());
                                    }
                                    // Only the Subject mapping is passed through TrimSmart with
                                    // "||".
                                    if (outLookField == "Subject" && value != null)
                                    {
                                        value = value.ToString().TrimSmart("||");
                                    }

                                    alteFieldObject.Value = value;
                                    break;
                                }
                        }
                    }
                }
            }
        }

        private static void SetDocument(Table table, object[] record, int i, string target, Field field)
        {
            string val = record[i]?.ToString();
            // Only a non-empty value whose target is named URL, compared case-insensitively, is
            // written; every other document mapping leaves the field unchanged.
            if (!string.IsNullOrEmpty(val) && string.Equals(target, "URL", StringComparison.OrdinalIgnoreCase))
            {
                if (val.StartsWith("http://") || val.StartsWith("https://"))
                {
                    // An http or https address is written unless the stored document is already a
                    // URL with this LinkName.
                    if (!(field.Value is Document document && document.IsUrl && object.Equals(document.LinkName, val)))
                    {
                        field.Value = table.Parent.Parent.Documents.CreateLink(val);
                    }
                }
                else
                {
                    val = "http://" + val;
                    field.Value = table.Parent.Parent.Documents.CreateLink(val);
                }
            }
        }



        private static void ActivateIndex(Table table, string name)
        {
            // An unknown name leaves the current active index in effect.
            if (table.Indexes.IsItem(name))
            {
                table.Indexes.SetActiveIndex(name);
            }
        }

        #endregion

    }
}
