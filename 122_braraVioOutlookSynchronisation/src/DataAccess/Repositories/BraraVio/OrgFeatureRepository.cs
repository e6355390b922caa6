/*
 * Reads and saves parent records, such as rows of Adressen or Ansprechpartner, that are flagged by
 * a row in a companion feature table whose Merkmal is "OutlookFavorit". A bulk read first collects
 * the parent keys from the user's feature rows. It then fetches the parent rows in parallel
 * batches of ids. A save updates or creates each parent row and then makes sure a feature row
 * points at it. Every read and save method holds one semaphore for its whole run, so these
 * operations never overlap on one instance.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using Castle.Windsor;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Interops;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal class OrgFeatureRepository : OrgBaseRepository, IOrgFeatureRepository
    {
        private readonly IBraraVioRepository _braraVioRepository;
        /// <summary>
        /// Maps a parent table name to its feature table name. A name not in the map gives a null
        /// feature table name from TryGetValue.
        /// </summary>
        private readonly ConcurrentDictionary<string, string> _features;
        /// <summary>
        /// A count of one makes this an async lock. It is not reentrant, so a method holding it
        /// must not call another method that waits on it.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OrgFeatureRepository(IBraraVioRepository braraVioRepository, IWindsorContainer container, IComObjectManager comObjectManager) :
            base(container, comObjectManager)
        {
            _braraVioRepository = braraVioRepository;
            _features = new ConcurrentDictionary<string, string>();
            _features.TryAdd("Adressen", "Adressmerkmale");
            _features.TryAdd("Ansprechpartner", "AnsprechpartnerMerkmale");
            _semaphore = new SemaphoreSlim(1, 1);
        }

        async Task<IEnumerable<object[]>> IOrgFeatureRepository.QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            return await GetRecordsAsync(fieldMappingsPair, userName, isStartedSyncOnOutlook, token);
        }

        async Task<object[]> IOrgFeatureRepository.QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook,
            CancellationToken token)
        {
            // Key and value are the current Table's name and the ID of its current record.
            // GetRecordAsync returns an empty array unless the mapping key equals this table name.
            string key = Table.Name;
            string value;
            await _semaphore.WaitAsync();
            try
            {
                value = GetFieldValue(Table, "ID")?.ToString();
            }
            finally
            {
                // Released before GetRecordAsync runs, because that method waits on the same
                // semaphore and would otherwise block forever.
                _semaphore.Release();
            }
            KeyValuePair<string, string> idPair = new KeyValuePair<string, string>(key, value);
            return await GetRecordAsync(fieldMappingsPair, idPair, isStartedSyncOnOutlook, token);
        }

        async Task<int> IOrgFeatureRepository.ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            string tableName = fieldMappingsPair.Key;
            // featureTableName is null when the mapping key is not one of the two tables in
            // _features.
            _features.TryGetValue(tableName, out string featureTableName);
            string parentFkName = tableName.GetFeatureFKName();
            string[,] fieldMappings = fieldMappingsPair.Value;
            return await SaveRecords(records, userName, tableName, featureTableName, parentFkName, fieldMappings, token);
        }

        async Task<string> IOrgFeatureRepository.ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            // Unlike ExecuteAsync, this uses the current Table's name rather than the mapping key.
            _features.TryGetValue(Table.Name, out string featureTableName);
            string parentFkName = Table.Name.GetFeatureFKName();
            string[,] fieldMappings = fieldMappingsPair.Value;
            return await SaveRecord(record, userName, featureTableName, parentFkName, fieldMappings, token);
        }

        private async Task<IEnumerable<object[]>> GetRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            try
            {
                // Held until the finally block, which covers every batch task started below, since
                // they are all awaited before the method leaves.
                await _semaphore.WaitAsync();

                IOrgTransformArray<IEnumerable<string>> transformToStrings = _container
                    .Resolve<IOrgTransformArray<IEnumerable<string>>>();

                _features.TryGetValue(fieldMappingsPair.Key, out string featureValue);
                // args[0] picks the feature table in GetOrgRead. The whole array (table, marker,
                // user) goes to the feature-value filter.
                string[] args = [featureValue, "OutlookFavorit", userName];
                IOrgRead orgReadFKeys = GetOrgRead(null, args);
                // Only the foreign-key fields are read, so fKeys ends up as the parent ids that
                // carry this user's feature row.
                orgReadFKeys.Fields = _braraVioRepository.GetForeignKeys(orgReadFKeys.Table);
                orgReadFKeys.Filter = orgReadFKeys.Table.Name.GetFeatureValueFilter(args);
                transformToStrings.OrgRead = orgReadFKeys;
                IEnumerable<string> fKeys = await _braraVioRepository.Read<IEnumerable<string>>(transformToStrings, token);

                string[] prefixes = [fieldMappingsPair.Key, "ID"];
                List<Task<IEnumerable<object[]>>> batchTasks = new List<Task<IEnumerable<object[]>>>();

                foreach (IEnumerable<string> batch in fKeys?.GetBatches(500))
                {
                    // Example: prefixes ["Adressen", "ID"] plus batch ["7", "9"] give ["Adressen",
                    // "ID", "7", "9"]. args2[0] names the parent table and the rest feed
                    // GetIDFilter.
                    string[] args2 = prefixes.Concat(batch).ToArray();

                    // Batches run concurrently on the thread pool. The token stops tasks that have
                    // not yet started.
                    Task<IEnumerable<object[]>> task = Task.Run( async () =>
                    {
                        // Each batch task resolves its own transformer, so no task reads another's OrgRead.
                        IOrgTransformArray<IEnumerable<object[]>> transformToObjects = _container.Resolve<IOrgTransformArray<IEnumerable<object[]>>>();
                        // The separator is given to GetIDFilter together with the batch ids; the
                        // single-record read passes an empty separator instead.
                        const string separator = " OR ";
                        IOrgRead orgReadRecords = GetOrgRead(null, args2);
                        orgReadRecords.Fields = _braraVioRepository.GetFields(orgReadRecords.Table, fieldMappingsPair.Value, isStartedSyncOnOutlook);
                        string expression = orgReadRecords.Table.Name.GetIDFilter(separator, args2);
                        // An empty expression would leave the read unfiltered, so it is rejected
                        // instead.
                        if (string.IsNullOrEmpty(expression)) throw new ArgumentNullException(nameof(expression));
                        orgReadRecords.Filter = GetParserRequest(expression);
                        transformToObjects.OrgRead = orgReadRecords;
                        return await _braraVioRepository.Read<IEnumerable<object[]>>(transformToObjects, token);

                    }, token);

                    batchTasks.Add(task);
                }

                // If any batch fails, this await throws, and the semaphore is still released in
                // finally.
                IEnumerable<object[]>[] results = await Task.WhenAll(batchTasks);
                // WhenAll keeps the tasks' order, so rows come out grouped by batch in the order
                // the batches were created.
                return results.SelectMany(batch => batch);
            }
            catch (OperationCanceledException ex)
            {
                throw ex;
            }
            catch (COMException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        private async Task<object[]> GetRecordAsync(KeyValuePair<string, string[,]> fieldMappingsPair, KeyValuePair<string, string>? idPair, bool isStartedSyncOnOutlook,
            CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();

                // Also returns an empty array when idPair is null, because its null Key never
                // equals the mapping key.
                if (fieldMappingsPair.Key != idPair?.Key)
                    return Array.Empty<object>();
                List<string> idKeys = ([]);
                idKeys.Add(idPair?.Value);
                string[] prefixes = [fieldMappingsPair.Key, "ID"];
                string[] args = prefixes.Concat(idKeys).ToArray();
                // Passing the current Table skips a fresh table lookup, but args[0] must still be
                // non-empty for GetOrgRead.
                IOrgRead orgRead = GetOrgRead(Table, args);
                orgRead.Fields = _braraVioRepository.GetFields(orgRead.Table, fieldMappingsPair.Value, isStartedSyncOnOutlook);
                // An empty separator is enough because only one id is in args.
                string expression = orgRead.Table.Name.GetIDFilter("", args);
                if (string.IsNullOrEmpty(expression)) throw new ArgumentNullException(nameof(expression));
                orgRead.Filter = GetParserRequest(expression);
                IOrgTransformArray<IEnumerable<object[]>> transformToObjects = _container.Resolve<IOrgTransformArray<IEnumerable<object[]>>>();
                transformToObjects.OrgRead = orgRead;
                IEnumerable<object[]> orgObjects = await _braraVioRepository.Read<IEnumerable<object[]>>(transformToObjects, token);
                // Only the first matching row is returned. The result is null when the read yields
                // no rows or a null sequence.
                return orgObjects?.FirstOrDefault();
            }
            catch (OperationCanceledException ex)
            {
                throw ex;
            }
            catch (COMException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        private async Task<int> SaveRecords(ICollection<object[]> records, string userName, string tableName, string featureTableName, string parentFkName, string[,] fieldMappings,
            CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();
                Table table = GetTable(tableName);
                Table featureTable = GetTable(featureTableName);
                // One transformer is reused for every record. Its OrgRead is overwritten each
                // time, which works because the loop awaits each read in turn.
                IOrgTransformArray<KeyValuePair<string, string>> transformToKeyValuePair = _container.Resolve<IOrgTransformArray<KeyValuePair<string, string>>>();
                foreach (object[] record in records)
                {
                    // The third-from-last element of the record is the lookup value for Find, so
                    // each record needs at least three elements.
                    bool? isExists = await _braraVioRepository.Find(table, record[record.Length - 3], token);
                    // A null result from Find is treated like false and takes the create path.
                    if (isExists != null && isExists.Value)
                    {
                        object uTableId = await _braraVioRepository.Update(table, record, fieldMappings, token);

                        // The feature lookup filters the feature table by parent foreign-key name
                        // and the parent id returned by Update.
                        string[] args = new[] { featureTableName, parentFkName, uTableId?.ToString() };
                        IOrgRead orgRead = GetOrgRead(null, args);
                        orgRead.Fields = _braraVioRepository.GetForeignKeys(orgRead.Table);
                        orgRead.Filter = orgRead.Table.Name.GetFeatureParentIdFilter(args);
                        transformToKeyValuePair.OrgRead = orgRead;
                        KeyValuePair<string, string> featureIdPair = await _braraVioRepository.Read<KeyValuePair<string, string>>(transformToKeyValuePair, token);
                        // A feature row already points at this parent and can be positioned by its
                        // oid, so nothing more is written for this record.
                        if (!string.IsNullOrEmpty(featureIdPair.Value?.ToString()) && featureTable.FindOid(featureIdPair.Value.ToString()))
                        {
                            continue;
                        }

                        featureTable.GoTop();
                        var (fFieldMappings, fRecord) = GetFeatures(userName, parentFkName, uTableId?.ToString());
                        await _braraVioRepository.Create(featureTable, fRecord, fFieldMappings, token);
                    }
                    else
                    {
                        // A newly created parent always gets a new feature row, without checking
                        // for an existing one.
                        object cTableId = await _braraVioRepository.Create(table, record, fieldMappings, token);
                        var (fFieldMappings, fRecord) = GetFeatures(userName, parentFkName, cTableId?.ToString());
                        await _braraVioRepository.Create(featureTable, fRecord, fFieldMappings, token);
                    }
                }

                // Returns the number of input records, since each one is either updated or
                // created; it is not a count of changed rows.
                return records.Count();
            }
            catch (OperationCanceledException ex)
            {
                throw ex;
            }
            catch (COMException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Does the same work as one pass of SaveRecords' loop, but on the current Table. It
        /// returns the parent row's id as a string.
        /// </summary>
        private  async Task<string> SaveRecord(object[] record, string userName, string featureTableName, string parentFkName, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();

                IOrgTransformArray<KeyValuePair<string, string>> transformToKeyValuePair = _container.Resolve<IOrgTransformArray<KeyValuePair<string, string>>>();
                Table featureTable = GetTable(featureTableName);
                bool? isExists = await _braraVioRepository.Find(Table, record[record.Length - 3], token);
                if (isExists != null && isExists.Value)
                {
                    object uTableId = await _braraVioRepository.Update(Table, record, fieldMappings, token);

                    string[] args = new[] { featureTableName, parentFkName, uTableId?.ToString() };
                    IOrgRead orgRead = GetOrgRead(null, args);
                    orgRead.Fields = _braraVioRepository.GetForeignKeys(orgRead.Table);
                    orgRead.Filter = orgRead.Table.Name.GetFeatureParentIdFilter(args);
                    transformToKeyValuePair.OrgRead = orgRead;
                    KeyValuePair<string, string> featureIdPair = await _braraVioRepository.Read<KeyValuePair<string, string>>(transformToKeyValuePair, token);
                    // An existing feature row for this parent ends the save early, returning the
                    // updated parent's id.
                    if (!string.IsNullOrEmpty(featureIdPair.Value?.ToString()) && featureTable.FindOid(featureIdPair.Value.ToString())) return uTableId.ToString();

                    featureTable.GoTop();
                    var (fFieldMappings, fRecord) = GetFeatures(userName, parentFkName, uTableId?.ToString());
                    await _braraVioRepository.Create(featureTable, fRecord, fFieldMappings, token);
                    return uTableId.ToString();
                }

                object cTableId = await _braraVioRepository.Create(Table, record, fieldMappings, token);
                var (fieldMappings1, record1) = GetFeatures(userName, parentFkName, cTableId?.ToString());
                await _braraVioRepository.Create(featureTable, record1, fieldMappings1, token);
                return cTableId.ToString();
            }
            catch (OperationCanceledException ex)
            {
                throw ex;
            }
            catch (COMException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Builds one feature row. Each mapping row keeps its target field name in the third column
        /// and leaves the first two empty. Record values line up by index: foreign key, user name
        /// into Wert, "OutlookFavorit" into Merkmal and the standard group name into Gruppe.
        /// Example: parent id "42" and user "u" give ["42", "u", "OutlookFavorit", standard group
        /// name].
        /// </summary>
        private (string[,] fFieldMappings, object[] fRecord) GetFeatures(string userName, string foreignKeyName, string foreignKeyValue)
        {
            string[,] featureFieldMappings = new[,]
            {
                {string.Empty, string.Empty, foreignKeyName},
                {string.Empty, string.Empty, "Wert"},
                {string.Empty, string.Empty, "Merkmal"},
                {string.Empty, string.Empty, "Gruppe"}
            };
            object[] featureRecord = [foreignKeyValue, userName, "OutlookFavorit", OrgFeatureGroup.Standard.GetName()];
            return (featureFieldMappings, featureRecord);
        }
    }
}
