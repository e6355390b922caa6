/*
 * Reads and writes organisation records, together with per-user favourite markers kept in a
 * companion feature table. Multi-record reads first collect the record keys that carry a marker
 * and then fetch the records in parallel batches. Writes update or create each record and then
 * reconcile the user's markers so that, where markers already exist, one plain favourite remains.
 * GetRecordsAsync, GetRecordAsync, SaveRecords and SaveRecord hold the single SemaphoreSlim for
 * their whole run, so the feature helpers they call must not wait on it again.
 * QueryAreExistingFeaturesAsync and ExecuteDeletingFeatureAsync call those helpers without taking
 * the lock. Feature rows are object arrays read by position.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal class OrgFeatureRepository(IInstanceFactory factory,
                                       IBraraVioRepository braraVioRepository) : OrgBaseRepository(factory, braraVioRepository),
                                                                                 IOrgFeatureRepository
    {
        /// <summary>
        /// Both markers are written to the feature table's "Merkmal" field.
        /// ProcessFeatureTableAsync turns a "new" marker into this plain one by promoting it.
        /// </summary>
        private const string FavoriteFeatureValue = "OutlookFavorit";
        private const string FavoriteNewFeatureValue = "OutlookFavoritNeu";

        /// <summary>
        /// A count of 1 admits one holder at a time. SemaphoreSlim is not reentrant, so code that
        /// holds it must never call another method here that also waits on it.
        /// </summary>
        private readonly SemaphoreSlim _semaphore = new(1, 1);

        async Task<IEnumerable<object[]>> IOrgFeatureRepository.QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
                                                                          string userName,
                                                                          CancellationToken token) =>
            await GetRecordsAsync(fieldMappingsPair,
                                  userName,
                                  token);

        /// <summary>
        /// The lock is taken only to read "ID" and is released before GetRecordAsync, which takes
        /// the same semaphore itself; holding it across that call would deadlock. The id pair
        /// reuses the mapping key, so GetRecordAsync's key check always passes.
        /// </summary>
        async Task<object[]> IOrgFeatureRepository.QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
                                                                            CancellationToken token)
        {
            Table table = _braraVioRepository.Table;
            string id;
            await _semaphore.WaitAsync(token);
            try
            {
                // The ID comes from the repository's current Table position. A missing value gives
                // a null id, which then goes unchanged into the filter list.
                id = _braraVioRepository.GetFieldValue(table, "ID")?.ToString();
            }
            finally
            {
                _semaphore.Release();
            }
            KeyValuePair<string, string> idPair = new(fieldMappingsPair.Key,
                                                      id);

            return await GetRecordAsync(fieldMappingsPair,
                                       idPair,
                                       token);
        }

        /// <summary>
        /// Returns true if the current database user has either marker on orgId. It returns false
        /// without reading anything when that user name cannot be found. This method does not take
        /// the semaphore.
        /// </summary>
        async Task<bool> IOrgFeatureRepository.QueryAreExistingFeaturesAsync(object orgId,
                                                                            string tableName,
                                                                            CancellationToken token)
        {
            token.ThrowIfCancellationRequested();

            string currentUserName = _braraVioRepository.Database?.Users?.CurrentUser?.Name;

            if (string.IsNullOrWhiteSpace(currentUserName))
            {
                return false;
            }

            string featureTableName = tableName.GetFeatureTableName();
            string featureFK = featureTableName.GetFeatureFKName();
            Table featureTable = _braraVioRepository.GetTable(featureTableName);
            string[,] fFieldMappings = GetFeatureFieldMappings(featureFK);

            // The "new" marker is checked first, and a hit returns at once, so the second query
            // only runs when the first finds nothing.
            if (await HasFeatureForCurrentUser(featureTable,
                                               orgId,
                                               featureFK,
                                               FavoriteNewFeatureValue,
                                               fFieldMappings,
                                               currentUserName,
                                               token))
            {
                return true;
            }

            if (await HasFeatureForCurrentUser(featureTable,
                                               orgId,
                                               featureFK,
                                               FavoriteFeatureValue,
                                               fFieldMappings,
                                               currentUserName,
                                               token))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The result is the number of records passed in, as counted by SaveRecords, not a count of
        /// rows that actually changed.
        /// </summary>
        async Task<int> IOrgFeatureRepository.ExecuteAsync(ICollection<object[]> records,
                                                          KeyValuePair<string, string[,]> fieldMappingsPair,
                                                          string userName,
                                                          CancellationToken token)
        {
            string tableName = fieldMappingsPair.Key;
            string featureTableName = tableName.GetFeatureTableName();
            string featureFK = tableName.GetFeatureFKName();
            string[,] mappings = fieldMappingsPair.Value;

            return await SaveRecords(records,
                                     userName,
                                     tableName,
                                     featureTableName,
                                     featureFK,
                                     mappings,
                                     token);
        }

        /// <summary>
        /// The feature table name goes into SaveRecord's featureTableName parameter. SaveRecord
        /// takes the main table from the repository's current Table, not from the mapping key. The
        /// returned string is the updated or created record ID.
        /// </summary>
        async Task<string> IOrgFeatureRepository.ExecuteSingleAsync(object[] record,
                                                                  KeyValuePair<string, string[,]> fieldMappingsPair,
                                                                  string userName,
                                                                  CancellationToken token)
        {
            string tableName = fieldMappingsPair.Key.GetFeatureTableName();
            string parentFkName = fieldMappingsPair.Key.GetFeatureFKName();

            return await SaveRecord(record,
                                    userName,
                                    tableName,
                                    parentFkName,
                                    fieldMappingsPair,
                                    token);
        }

        /// <summary>
        /// Deletes every plain marker the current user has on orgId, then reports whether one was
        /// deleted and whether a "new" marker is still present. OldFeatureNotFound is set to -1
        /// both when there is no current user name and when nothing was deleted. In the first case
        /// the method returns before either feature query runs.
        /// </summary>
        async Task<IDeleteResult> IOrgFeatureRepository.ExecuteDeletingFeatureAsync(object orgId,
                                                                                 string tableName,
                                                                                 CancellationToken token)
        {
            token.ThrowIfCancellationRequested();

            IDeleteResult deleteResult = Factory.Create<IDeleteResult>();
            string currentUserName = _braraVioRepository.Database?.Users?.CurrentUser?.Name;

            if (string.IsNullOrWhiteSpace(currentUserName))
            {
                deleteResult.OldFeatureNotFound = -1;
                return deleteResult;
            }

            string featureTableName = tableName.GetFeatureTableName();
            string featureFK = featureTableName.GetFeatureFKName();
            Table featureTable = _braraVioRepository.GetTable(featureTableName);
            string[,] fFieldMappings = GetFeatureFieldMappings(featureFK);

            deleteResult.OldFeatureDeleted = await DeleteFeatureForCurrentUser(featureTable,
                                                                               orgId,
                                                                               featureFK,
                                                                               FavoriteFeatureValue,
                                                                               fFieldMappings,
                                                                               currentUserName,
                                                                               token);

            if (!deleteResult.OldFeatureDeleted)
            {
                deleteResult.OldFeatureNotFound = -1;
            }

            deleteResult.NewFeatureExists = await HasFeatureForCurrentUser(featureTable,
                                                                          orgId,
                                                                          featureFK,
                                                                          FavoriteNewFeatureValue,
                                                                          fFieldMappings,
                                                                          currentUserName,
                                                                          token);

            return deleteResult;
        }

        /// <summary>
        /// Works in two stages under the lock. First, the feature table is read for foreign keys
        /// whose marker and user match the filter values. Second, those keys are split with
        /// GetBatches(500) and each batch is read from the main table on its own task. The batch
        /// results are concatenated.
        /// </summary>
        private async Task<IEnumerable<object[]>> GetRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
                                                                 string userName,
                                                                 CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                IOrgTransformArray<IEnumerable<string>> orgTransformArray = Factory.Create<IOrgTransformArray<IEnumerable<string>>>();
                string featureTableName = fieldMappingsPair.Key.GetFeatureTableName();
                // The order matters: GetOrgRead resolves the feature table from element 0, and the
                // same array is then handed to GetFeatureValueFilter.
                string[] featureFilters = [featureTableName,
                                         FavoriteFeatureValue,
                                         FavoriteNewFeatureValue,
                                         userName];
                IOrgRead orgRead = GetOrgRead(null, featureFilters);

                orgRead.Fields = _braraVioRepository.GetForeignKeys(orgRead.Table);
                orgRead.Filter = orgRead.Table.Name.GetFeatureValueFilter(featureFilters);
                orgTransformArray.OrgRead = orgRead;

                IEnumerable<string> records = await _braraVioRepository.Read(orgTransformArray, token);
                // Each batch argument list starts with the main table name, which GetOrgRead needs
                // as args[0], and "ID", followed by that batch's keys. GetIDFilter joins these
                // with " OR ".
                string[] commonFields = [fieldMappingsPair.Key, "ID"];
                List<Task<IEnumerable<object[]>>> tasks = [];

                foreach (IEnumerable<string> singleRecord in records?.GetBatches(500))
                {
                    string[] args = [.. commonFields,
                                          .. singleRecord];
                    // Each task builds its own IOrgRead and transform array, so parallel batches
                    // share no reader object. The token is also passed to Task.Run, so tasks that
                    // have not started yet are cancelled.
                    Task<IEnumerable<object[]>> task = Task.Run(async () =>
                    {
                        IOrgTransformArray<IEnumerable<object[]>> batchTransformArray = Factory.Create<IOrgTransformArray<IEnumerable<object[]>>>();
                        const string filter = " OR ";
                        IOrgRead orgRead = GetOrgRead(null, args);

                        orgRead.Fields = _braraVioRepository.GetFields(orgRead.Table, fieldMappingsPair.Value, 2);

                        string filterExpression = orgRead.Table.Name.GetIDFilter(filter,
                                                                                 args);

                        // An empty filter is rejected instead of being sent, because running the
                        // read with no ID condition would not restrict it to the batch.
                        if (string.IsNullOrEmpty(filterExpression))
                        {
                            throw new ArgumentNullException("expression");
                        }

                        orgRead.Filter = _braraVioRepository.GetParserRequest(filterExpression);
                        batchTransformArray.OrgRead = orgRead;

                        return await _braraVioRepository.Read(batchTransformArray,
                                                              token);
                    },
                                               token);
                    tasks.Add(task);
                }

                // WhenAll keeps task order, so the results follow batch order. If any batch faults
                // or is cancelled, awaiting WhenAll rethrows and no partial result is returned.
                return (await Task.WhenAll(tasks)).SelectMany(batch => batch);
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // The lock is released only after every batch task has finished or failed, because
                // WhenAll is awaited inside the try.
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Returns an empty array, not null, when the id pair's key differs from the mapping key.
        /// It returns null when the read yields no rows or a null sequence, and otherwise only the
        /// first row.
        /// </summary>
        private async Task<object[]> GetRecordAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
                                                   KeyValuePair<string, string>? idPair,
                                                   CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                // A null idPair gives a null key here, so it yields the empty array unless the
                // mapping key is also null.
                if (!string.Equals(fieldMappingsPair.Key, idPair?.Key))
                {
                    return [];
                }

                List<string> idList = [];
                idList.Add(idPair?.Value);
                List<string> requestables = idList;
                // The filter list becomes [table name, "ID", id]. Element 0 lets GetOrgRead find
                // the table, and because there is just one id, GetIDFilter gets an empty
                // separator.
                string[] filters = [.. new[] {  fieldMappingsPair.Key,
                                              "ID",
                                  }.Concat(requestables)];
                IOrgRead orgRead = GetOrgRead(null, filters);
                orgRead.Fields = _braraVioRepository.GetFields(orgRead.Table, fieldMappingsPair.Value, 2);

                string filterExpression = orgRead.Table.Name.GetIDFilter("",
                                                                          filters);
                if (string.IsNullOrEmpty(filterExpression))
                {
                    throw new ArgumentNullException("expression");
                }

                orgRead.Filter = _braraVioRepository.GetParserRequest(filterExpression);

                IOrgTransformArray<IEnumerable<object[]>> orgTransformArray = Factory.Create<IOrgTransformArray<IEnumerable<object[]>>>();
                orgTransformArray.OrgRead = orgRead;

                IEnumerable<object[]> records = await _braraVioRepository.Read(orgTransformArray,
                                                                               token);

                return records?.FirstOrDefault();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Records are processed one after another while the lock is held, and each is followed by
        /// marker reconciliation for that record. An exception stops the loop at the failing
        /// record, and the records before it have already been written.
        /// </summary>
        private async Task<int> SaveRecords(ICollection<object[]> records,
                                           string userName,
                                           string tableName,
                                           string featureTableName,
                                           string parentFkName,
                                           string[,] fieldMappings,
                                           CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                Table table = _braraVioRepository.GetTable(tableName);
                Table featureTable = _braraVioRepository.GetTable(featureTableName);

                foreach (object[] singleRecord in records)
                {
                    // The lookup value is always the third element from the end of the record; for
                    // example, a 10-element record is looked up by index 7. A null result from
                    // Find is treated like false, so the record is created.
                    bool? exists = await _braraVioRepository.Find(table,
                                                                  singleRecord[singleRecord.Length - 3],
                                                                  token,
                                                                  "ID");

                    // Update returns the org ID used for reconciliation. The continue skips the
                    // create path below.
                    if (exists != null && exists.Value)
                    {
                        object orgId = await _braraVioRepository.Update(@table: table,
                                                                      args: singleRecord,
                                                                      fieldMappings: fieldMappings,
                                                                      token: token);
                        await ProcessFeatureTableAsync(userName,
                                                       parentFkName,
                                                       featureTable,
                                                       orgId,
                                                       token);
                        continue;
                    }

                    object recordID = await _braraVioRepository.Create(@table: table,
                                                                     args: singleRecord,
                                                                     fieldMappings: fieldMappings,
                                                                     token: token);

                    await ProcessFeatureTableAsync(userName,
                                                   parentFkName,
                                                   featureTable,
                                                   recordID,
                                                   token);
                }

                // The count is taken from the input collection, so it equals records.Count whether
                // each item was updated or created.
                return records.Count();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Follows the same find, update-or-create and reconcile sequence as SaveRecords for a
        /// single record, but against the repository's current Table. The returned ID is converted
        /// to a string.
        /// </summary>
        private async Task<string> SaveRecord(object[] record,
                                              string userName,
                                              string featureTableName,
                                              string parentFkName,
                                              KeyValuePair<string, string[,]> fieldMappingsPair,
                                              CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                Table table = _braraVioRepository.Table;
                Table featureTable = _braraVioRepository.GetTable(featureTableName);

                bool? exists = await _braraVioRepository.Find(table,
                                                              record[record.Length - 3],
                                                              token,
                                                              "ID");

                // Update Org Table
                if (exists != null && exists.Value)
                {
                    object uRecordID = await _braraVioRepository.Update(@table: table,
                                                                      args: record,
                                                                      fieldMappings: fieldMappingsPair.Value,
                                                                      token: token);

                    await ProcessFeatureTableAsync(userName,
                                                 parentFkName,
                                                 featureTable,
                                                 uRecordID,
                                                 token);

                    return uRecordID.ToString();
                }
                // Create Org Table
                object recordID = await _braraVioRepository.Create(@table: table,
                                                                 args: record,
                                                                 fieldMappings: fieldMappingsPair.Value,
                                                                 token: token);

                await ProcessFeatureTableAsync(userName,
                                               parentFkName,
                                               featureTable,
                                               recordID,
                                               token);

                return recordID.ToString();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Reconciles one record's markers for userName, in three cases. If the user has plain
        /// markers, all of their "new" markers are deleted and only the most recent plain one is
        /// kept. If they only have "new" markers, all but the most recent are deleted and that one
        /// is promoted to plain. If they have neither, a plain marker is created. A blank userName
        /// skips all of this.
        /// </summary>
        private async Task ProcessFeatureTableAsync(string userName,
                                                   string parentFkName,
                                                   Table featureTable,
                                                   object recordID,
                                                   CancellationToken token)
        {
            if (string.IsNullOrWhiteSpace(userName))
            {
                return;
            }

            string[,] fFieldMappings = GetFeatureFieldMappings(parentFkName);
            IEnumerable<object[]> favoriteNewFeatures = await GetFeatures(featureTable,
                                                                         recordID,
                                                                         parentFkName,
                                                                         FavoriteNewFeatureValue,
                                                                         fFieldMappings,
                                                                         token);
            IEnumerable<object[]> favoriteFeatures = await GetFeatures(featureTable,
                                                                      recordID,
                                                                      parentFkName,
                                                                      FavoriteFeatureValue,
                                                                      fFieldMappings,
                                                                      token);
            // User matching is case-insensitive, so rows for "Anna" and "ANNA" both count as the
            // same user's.
            List<object[]> currentUserFavoriteNewFeatures = favoriteNewFeatures.Where(feature => IsFeatureOfUser(feature,
                                                                                                                userName))
                                                                              .ToList();
            List<object[]> currentUserFavorite = favoriteFeatures.Where(feature => IsFeatureOfUser(feature,
                                                                                                 userName))
                                                                 .ToList();

            if (currentUserFavorite.Any())
            {
                // OrderByDescending is stable, so when two rows have the same date the one read
                // first is kept. Rows with no DateTime sort last, because GetFeatureModifiedOn
                // returns MinValue for them.
                object[] newestFeature = currentUserFavorite.OrderByDescending(GetFeatureModifiedOn)
                                                            .First();

                await DeleteFeaturesAsync(featureTable,
                                          currentUserFavoriteNewFeatures,
                                          token);
                // For example, two plain rows dated March and January plus one "new" row: the
                // "new" row is deleted first, then the January row, and the March row remains.
                foreach (object[] feature in currentUserFavorite)
                {
                    // The comparison is by array reference, so another row with identical contents
                    // is still deleted; only the exact array chosen above is kept.
                    if (feature != newestFeature)
                    {
                        await DeleteFeatureAsync(featureTable,
                                                  feature,
                                                  token);
                    }
                }

                return;
            }

            if (currentUserFavoriteNewFeatures.Any())
            {
                object[] newestFeature = currentUserFavoriteNewFeatures.OrderByDescending(GetFeatureModifiedOn)
                                                                        .First();

                foreach (object[] feature in currentUserFavoriteNewFeatures)
                {
                    if (feature != newestFeature)
                    {
                        await DeleteFeatureAsync(featureTable,
                                                  feature,
                                                  token);
                    }
                }

                // Deleting the older rows before promoting means the user ends up with exactly one
                // plain marker from this case.
                await PromoteFeatureToFavoriteAsync(featureTable,
                                                     newestFeature,
                                                     parentFkName,
                                                     token);
                return;
            }

            // The value order must match the rows of GetFeatureFieldMappings: foreign key, then
            // user name into "Wert", marker into "Merkmal", group into "Gruppe", and null for both
            // validity dates.
            object[] featureValues = GetFeatureValues(userName,
                                                      recordID?.ToString(),
                                                      FavoriteFeatureValue);

            await _braraVioRepository.Create(featureTable,
                                             featureValues,
                                             fFieldMappings,
                                             token);
        }

        /// <summary>
        /// Deletes every row of the given marker that belongs to userName, one at a time. It
        /// returns true if at least one row was deleted; rows of other users are left alone.
        /// </summary>
        private async Task<bool> DeleteFeatureForCurrentUser(Table featureTable,
                                                            object recordID,
                                                            string parentFkName,
                                                            string featureValue,
                                                            string[,] fFieldMappings,
                                                            string userName,
                                                            CancellationToken token)
        {
            IEnumerable<object[]> features = await GetFeatures(featureTable,
                                                               recordID,
                                                               parentFkName,
                                                               featureValue,
                                                               fFieldMappings,
                                                               token);
            bool deleted = false;

            foreach (object[] feature in features)
            {
                if (!IsFeatureOfUser(feature,
                                     userName))
                {
                    continue;
                }

                await DeleteFeatureAsync(featureTable,
                                           feature,
                                           token);
                deleted = true;
            }

            return deleted;
        }

        /// <summary>
        /// Reads the rows of one marker for one parent record. Element 0 of the filter array only
        /// satisfies GetOrgRead's name check, because the table is passed in directly and no lookup
        /// happens. The rest goes to GetFeatureParentIdFilter in the order marker, foreign key
        /// name, record id.
        /// </summary>
        private async Task<IEnumerable<object[]>> GetFeatures(Table featureTable,
                                                             object recordID,
                                                             string parentFkName,
                                                             string featureValue,
                                                             string[,] fFieldMappings,
                                                             CancellationToken token)
        {
            IOrgTransformArray<IEnumerable<object[]>> orgTransformArray = Factory.Create<IOrgTransformArray<IEnumerable<object[]>>>();

            string[] featureFilters = [featureTable.Name,
                                     featureValue,
                                     parentFkName,
                                     recordID?.ToString()];
            IOrgRead orgRead = GetOrgRead(featureTable, featureFilters);

            orgRead.Fields = _braraVioRepository.GetFields(featureTable,
                                                           fFieldMappings,
                                                           2);
            orgRead.Filter = orgRead.Table.Name.GetFeatureParentIdFilter(featureFilters);
            orgTransformArray.OrgRead = orgRead;

            return await _braraVioRepository.Read(orgTransformArray,
                                                  token);
        }

        /// <summary>
        /// Answers whether any row of the given marker on recordID belongs to userName. All
        /// matching rows are read first, and the user filter is applied in memory.
        /// </summary>
        private async Task<bool> HasFeatureForCurrentUser(Table featureTable,
                                                          object recordID,
                                                          string parentFkName,
                                                          string featureValue,
                                                          string[,] fFieldMappings,
                                                          string userName,
                                                          CancellationToken token)
        {
            IEnumerable<object[]> features = await GetFeatures(featureTable,
                                                               recordID,
                                                               parentFkName,
                                                               featureValue,
                                                               fFieldMappings,
                                                               token);

            return features.Any(feature => IsFeatureOfUser(feature,
                                                            userName));
        }

        private async Task DeleteFeaturesAsync(Table featureTable,
                                              IEnumerable<object[]> features,
                                              CancellationToken token)
        {
            foreach (object[] feature in features)
            {
                await DeleteFeatureAsync(featureTable,
                                          feature,
                                          token);
            }
        }

        /// <summary>
        /// A row without an OID is skipped silently. A null result from DeleteOId is treated as
        /// failure and raises an InvalidOperationException with the localized message.
        /// </summary>
        private async Task DeleteFeatureAsync(Table featureTable,
                                             object[] feature,
                                             CancellationToken token)
        {
            string featureOId = GetFeatureOId(feature);

            if (string.IsNullOrWhiteSpace(featureOId))
            {
                return;
            }

            object oid = await _braraVioRepository.DeleteOId(featureTable,
                                                            featureOId,
                                                            token);

            if (oid == null)
            {
                throw new InvalidOperationException(string.Format(ResourcesDecoder.FeatureDeleteFailed,
                                                                  featureOId));
            }
        }

        /// <summary>
        /// Changes an existing row's "Merkmal" to the plain marker instead of deleting it and
        /// creating a new one. The table access runs on a thread-pool task. A cancellation noticed
        /// inside the task returns without changes, while one that happens before the task starts
        /// makes the await throw.
        /// </summary>
        private async Task PromoteFeatureToFavoriteAsync(Table featureTable,
                                                         object[] feature,
                                                         string parentFkName,
                                                         CancellationToken token)
        {
            string featureOId = GetFeatureOId(feature);

            if (string.IsNullOrWhiteSpace(featureOId))
            {
                return;
            }

            await Task.Run(() =>
            {
                if (token.IsCancellationRequested)
                {
                    return;
                }

                // FindOid must succeed first, so that the field value written below lands on the
                // row found by this OID.
                if (!featureTable.FindOid(featureOId,
                                          OrgDbNavEnum.orgDbNavSelected))
                {
                    throw new InvalidOperationException(string.Format(ResourcesDecoder.FeatureDeleteFailed,
                                                                      featureOId));
                }

                _ = GetFeatureParentId(feature);
                _ = GetFeatureUserName(feature);
                _ = GetFeatureName(feature);

                // The field is checked for existence and writability before being set, so a
                // missing or read-only column raises a descriptive InvalidOperationException
                // instead of failing inside the write.
                if (!featureTable.Fields.IsItem("Merkmal"))
                {
                    throw new InvalidOperationException("Feature update failed because field Merkmal is missing.");
                }

                Field featureValueField = featureTable.Fields["Merkmal"];

                if (!featureValueField.CanWrite)
                {
                    throw new InvalidOperationException("Feature update failed because field Merkmal is not writable.");
                }

                featureValueField.Value = FavoriteFeatureValue;
                featureTable.Write();
            },
            token);
        }

        /// <summary>
        /// Index 1 holds the "Wert" column, which GetFeatureValues fills with the user name. The
        /// comparison is ordinal and case-insensitive, and rows shorter than two elements never
        /// match.
        /// </summary>
        private bool IsFeatureOfUser(object[] feature,
                                     string userName)
        {
            if (feature == null ||
                string.IsNullOrWhiteSpace(userName) ||
                feature.Length <= 1)
            {
                return false;
            }

            return string.Equals(feature[1]?.ToString(),
                                 userName,
                                 StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Index 0 is the foreign key column, the first row of GetFeatureFieldMappings. A null or
        /// empty row gives null.
        /// </summary>
        private string GetFeatureParentId(object[] feature)
        {
            if (feature == null ||
                feature.Length == 0)
            {
                return null;
            }

            return feature[0]?.ToString();
        }

        private string GetFeatureUserName(object[] feature)
        {
            if (feature == null ||
                feature.Length <= 1)
            {
                return null;
            }

            return feature[1]?.ToString();
        }

        private string GetFeatureName(object[] feature)
        {
            if (feature == null ||
                feature.Length <= 2)
            {
                return null;
            }

            return feature[2]?.ToString();
        }

        /// <summary>
        /// The OID is taken from the second-to-last element; for an 8-element row that is index 6.
        /// Rows shorter than two elements give null, and DeleteFeatureAsync and
        /// PromoteFeatureToFavoriteAsync then skip them.
        /// </summary>
        private string GetFeatureOId(object[] feature)
        {
            if (feature == null ||
                feature.Length < 2)
            {
                return null;
            }

            return feature[feature.Length - 2]?.ToString();
        }

        /// <summary>
        /// Looks for a DateTime at the fourth, fifth and sixth positions from the end first, then
        /// scans the whole row from the end. For an 8-element row it tries 5, 4 and 3, then 7 down
        /// to 0. For a 4-element row the candidates are 1, 0 and -1, and the negative index is
        /// skipped. Strings are not parsed, and a row with no DateTime returns MinValue.
        /// </summary>
        private DateTime GetFeatureModifiedOn(object[] feature)
        {
            if (feature == null ||
                feature.Length == 0)
            {
                return DateTime.MinValue;
            }

            int[] candidateIndexes = [feature.Length - 3,
                                    feature.Length - 4,
                                    feature.Length - 5];

            foreach (int index in candidateIndexes)
            {
                if (index < 0 || index >= feature.Length)
                {
                    continue;
                }

                object value = feature[index];

                if (value is DateTime dateTime)
                {
                    return dateTime;
                }
            }

            for (int i = feature.Length - 1; i >= 0; i--)
            {
                object value = feature[i];

                if (value is DateTime dateTime)
                {
                    return dateTime;
                }
            }

            return DateTime.MinValue;
        }

        /// <summary>
        /// Six rows of three columns, where only the third column names a field; group and
        /// relevance are always empty. The row order fixes both the column order of feature rows
        /// read through GetFields and the value order expected from GetFeatureValues.
        /// </summary>
        private string[,] GetFeatureFieldMappings(string foreignKeyName)
        {
            string group = string.Empty;
            string relevance = string.Empty;

            return new[,]
            {
                { group, relevance, foreignKeyName },
                { group, relevance, "Wert" },
                { group, relevance, "Merkmal" },
                { group, relevance, "Gruppe" },
                { group, relevance, "GültigVom" },
                { group, relevance, "GültigBis" },
            };
        }

        /// <summary>
        /// Builds a new marker row with the group name taken from
        /// OrgFeatureGroup.DiverseInformationen and no validity dates. foreignKeyValue may be null
        /// when the record ID was null.
        /// </summary>
        private object[] GetFeatureValues(string userName,
                                         string foreignKeyValue,
                                         string featureValue = FavoriteFeatureValue)
        {
            OrgFeatureGroup featureGroup = OrgFeatureGroup.DiverseInformationen;
            string group = featureGroup.GetName();
            object validFrom = null;
            object validTo = null;

            return [foreignKeyValue,
                  userName,
                  featureValue,
                  group,
                  validFrom,
                  validTo];
        }
    }
}
