/*
 * Keeps Outlook contact items and braraVio feature records in step for the synchronisation
 * direction held in SynchronizationType (DL, UL or BiDir). The Retrieve methods fill the inherited
 * Records and OlItems collections. The Reload methods delete or add entries whose counterpart is
 * missing. CompareObjects sorts mismatched pairs into the sets to write, and the Save methods pass
 * those sets to the repositories. Both kinds of entry are object arrays whose org id, table name
 * and modified-on values sit at fixed offsets from the array's end, and pairs are matched on the
 * org id and table name slots.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Consts;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Threading;
using System.Collections;
using System.Threading.Tasks;
using System.Collections.Generic;
using Enum = System.Enum;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using System.Linq;
using System.Collections.Concurrent;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    /// <summary>
    /// Implements IOlContactItem on top of BaseOlItem. The Retrieve, Reload and CompareObjects
    /// overrides switch on SynchronizationType so each direction runs only its own steps, and any
    /// other value throws NotImplementedException with a localized message.
    /// </summary>
    internal class OlContactItem : BaseOlItem, IOlContactItem
    {
        /// <summary>
        /// Stores the repositories and the comparer that GetSets uses to decide whether a matched
        /// pair differs. The base receives the braraVio repository, which PerformRecordReload reads
        /// as _braraVioRepository.
        /// </summary>
        public OlContactItem(IOrgFeatureRepository featureRepository,
                             IOlContactItemRepository contactItemRepository,
                             IOutlookRepository outlookRepository,
                             IBraraVioRepository braraVioRepository,
                             IEqualityComparer<object[]> comparer) : base(braraVioRepository)
        {
            _featureRepository = featureRepository;
            _contactItemRepository = contactItemRepository;
            _outlookRepository = outlookRepository;
            _comparer = comparer;
            DataType = "braraVio.Contact";
            // A count of one makes the semaphore an async lock, so only one of the Add methods at
            // a time can reassign Records or OlItems.
            _semaphore = new SemaphoreSlim(1);
        }

        /// <summary>
        /// DL fetches nothing here. UL appends the single record that QuerySingleOrDefaultAsync
        /// finds for the mapping pair. BiDir appends every record that QueryAsync returns for the
        /// pair and user name.
        /// </summary>
        public override async Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.DL:
                    {
                        break;
                    }
                case SyncingType.UL:
                    {
                        await AddRecordAsync(fieldMappingsPair, token);
                        break;
                    }
                case SyncingType.BiDir:
                    {
                        await AddRecordsAsync(fieldMappingsPair, userName, token);
                        break;
                    }
                default:
                    {
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                    }
            }
        }

        /// <summary>
        /// Only BiDir loads contact items here; DL and UL leave OlItems unchanged.
        /// </summary>
        public override async Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.DL:
                case SyncingType.UL:
                    {
                        break;
                    }
                case SyncingType.BiDir:
                    {
                        await AddOlItems(fieldMappingsPair, token);
                        break;
                    }
                default:
                    {
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                    }
            }
        }

        /// <summary>
        /// DL re-checks the first contact item against braraVio, BiDir removes records whose
        /// contact counterpart is gone, and UL does nothing.
        /// </summary>
        public override async Task ReloadRecords(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.DL:
                    {
                        await PerformRecordReload(fieldMappingsPairs, token);
                        break;
                    }
                case SyncingType.UL:
                    {
                        break;
                    }
                case SyncingType.BiDir:
                    {
                        await PerformRecordsReload(fieldMappingsPairs, token);
                        break;
                    }
                default:
                    {
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                    }
            }
        }

        /// <summary>
        /// UL builds one contact item for the first record, BiDir deletes contact items that have
        /// no matching record, and DL does nothing.
        /// </summary>
        public override async Task ReloadOlItems(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.DL:
                    {
                        break;
                    }
                case SyncingType.UL:
                    {
                        await PerformOlItemReload(fieldMappingsPairs, token);
                        break;
                    }
                case SyncingType.BiDir:
                    {
                        await PerformOlItemsReload(fieldMappingsPairs, token);
                        break;
                    }
                default:
                    {
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                    }
            }
        }

        /// <summary>
        /// The tuple order depends on the direction. DL returns the records set first and the
        /// contact set second, while UL and BiDir return the contact set first. GetSets treats
        /// contact items as primaries under DL and records as primaries otherwise, so the caller
        /// must read the elements in the order that matches SynchronizationType.
        /// </summary>
        public override async Task<(IEnumerable<object[]>, IEnumerable<object[]>)> CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.DL:
                    {
                        (var updatedRecords, var updatedOlItems) = await GetSets(OlItems, Records, fieldMappingsPairs, token);
                        return (updatedRecords, updatedOlItems);
                    }
                case SyncingType.UL:
                case SyncingType.BiDir:
                    {
                        (var updatedOlItems, var updatedRecords) = await GetSets(Records, OlItems, fieldMappingsPairs, token);
                        return (updatedOlItems, updatedRecords);
                    }
                default:
                    {
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                    }
            }
        }

        public override async Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            var tableName = fieldMappingsPair.Key;
            // An empty input returns before filtering. An empty result from GetFilteredObjects for
            // this table also skips the repository call, so a batch with no rows for the table
            // executes nothing.
            if (!records.Any())
            {
                return;
            }
            var updatedRecords = GetFilteredObjects(records, tableName).ToList();
            if (!updatedRecords.Any())
            {
                return;
            }
            await _featureRepository.ExecuteAsync(updatedRecords, fieldMappingsPair, userName, token);
        }

        public override async Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            var tableName = fieldMappingsPair.Key;
            if (!olItems.Any())
            {
                return;
            }
            var updatedOlItems = GetFilteredObjects(olItems, tableName).ToList();
            if (!updatedOlItems.Any())
            {
                return;
            }
            // The repository receives the whole current OlItems collection as well as the filtered
            // items to write.
            await _contactItemRepository.ExecuteAsync(OlItems, updatedOlItems, fieldMappingsPair.Value, viewModel);
        }

        /// <summary>
        /// Handles one pair at a time, using only the first contact item and the first record. With
        /// no contact items nothing is saved, even if a record is given.
        /// </summary>
        public override async Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            if (!olItems.Any())
            {
                return;
            }
            var olItem = olItems.First();
            if (records.Any())
            {
                var record = records.First();
                // The table name, and the org id returned by ExecuteSingleAsync, are written into
                // the contact item's trailing slots before the contact repository runs. The saved
                // contact therefore carries the key that later matching on those two slots relies
                // on.
                olItem[olItem.Length - FieldOffsets.TableName] = fieldMappingsPair.Key;
                // The cancellation token comes from the view model here, not from a parameter.
                var result = await _featureRepository.ExecuteSingleAsync(record, fieldMappingsPair, userName, viewModel.CancellationTokenSource.Token);
                olItem[olItem.Length - FieldOffsets.OrgId] = result;
                await _contactItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }
            else
            {
                // Without a record, the contact items are written with whatever org id and table
                // name slots they already hold.
                await _contactItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }

        }

        public override void ResetCounter()
        {
            // Sets the Outlook repository's Counter back to the default value of its type.
            _outlookRepository.Counter = default;
        }

        protected override async Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            // A null or empty query result returns before the semaphore is taken, so an empty
            // table never waits on the lock.
            var records = await _featureRepository.QueryAsync(fieldMappingsPair, userName, token);
            if (records == null)
            {
                return;
            }
            if (!records.Any())
            {
                return;
            }
            // Concat is deferred, so the new records are chained onto Records rather than copied.
            // The semaphore stops two concurrent calls from reading the same Records, which would
            // make one of them lose the other's addition.
            await _semaphore.WaitAsync(token);
            try
            {
                Records = Records.Concat(records);
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Appends at most one record, and a null result leaves Records unchanged. Unlike
        /// AddRecordsAsync, it takes no user name.
        /// </summary>
        protected override async Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair, CancellationToken token)
        {
            var record = await _featureRepository.QuerySingleOrDefaultAsync(fieldMappingsKeyValuePair, token);
            if (record == null)
            {
                return;
            }
            await _semaphore.WaitAsync(token);
            try
            {
                Records = Records.Append(record);
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Follows the same pattern as AddRecordsAsync, but reads contact items from the contact
        /// repository and appends them to OlItems under the shared semaphore.
        /// </summary>
        protected override async Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            var olItems = await _contactItemRepository.QueryAsync(fieldMappingsPair, token);
            if (olItems == null)
            {
                return;
            }
            if (!olItems.Any())
            {
                return;
            }
            await _semaphore.WaitAsync(token);
            try
            {
                OlItems = OlItems.Concat(olItems);
            }
            finally
            {
                _semaphore.Release();
            }
        }

        protected override async Task PerformRecordsReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // Entries of Records that FindMissingElements reports against OlItems, using the org
            // id and table name slots, go to ProcessMissingRecords. Only entries whose feature
            // deletion is confirmed are removed. The removal compares just those two slots, so a
            // record with other changed fields still matches. Except also yields distinct
            // elements, so records that share an org id and table name collapse to one.
            var missingOlItems = Records.FindMissingElements(OlItems, FieldOffsets.OrgId, FieldOffsets.TableName);
            var removed = await ProcessMissingRecords(missingOlItems, token);
            if (!removed.IsEmpty)
            {
                Records = Records.Except(removed, new PartialObjectArrayComparer(FieldOffsets.OrgId, FieldOffsets.TableName));
            }
        }

        protected override async Task PerformRecordReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // Works only on the first contact item, so OlItems must not be empty or First throws
            // InvalidOperationException. A null org id or table name ends the method with no
            // changes.
            var olItem = OlItems.First();
            var orgId = olItem[olItem.Length - FieldOffsets.OrgId];
            var orgTableName = olItem[olItem.Length - FieldOffsets.TableName];
            if (orgId == null || orgTableName == null)
            {
                return;
            }
            _ = _outlookRepository.OlFolderData.ContactsTarget.StoreID;
            var tableName = orgTableName.ToString();
            braraVio.Interop.DbServer.Table orgTable = _braraVioRepository.GetTable(tableName);
            // Find looks the org id up in the table's ID field. A null or false result counts as
            // not found and deletes the contact item, which is dropped from OlItems only when the
            // delete reports success.
            var result = await _braraVioRepository.Find(orgTable, orgId, token, "ID");
            if (!result.HasValue || (result.HasValue && !result.Value))
            {
                if (await _contactItemRepository.ExecuteSingleDlete(olItem, token))
                {
                    OlItems = OlItems.Except(new List<object[]>() { olItem }, new PartialObjectArrayComparer(FieldOffsets.OrgId, FieldOffsets.TableName));
                }
            }
            // This check runs whether or not the lookup above found the row. When features exist,
            // the record is added through the mapping pair whose key equals the table name. If no
            // key matches, FirstOrDefault passes a default pair with a null key and value.
            // Otherwise the contact item is deleted.
            if (await _featureRepository.QueryAreExistingFeaturesAsync(orgId, tableName, token))
            {
                var kv = fieldMappingsPairs.FirstOrDefault(x => object.Equals(x.Key, orgTableName));
                await AddRecordAsync(kv, token);
            }
            else
            {
                if (await _contactItemRepository.ExecuteSingleDlete(olItem, token))
                {
                    OlItems = OlItems.Except(new List<object[]>() { olItem }, new PartialObjectArrayComparer(FieldOffsets.OrgId, FieldOffsets.TableName));
                }
            }
        }

        protected override async Task PerformOlItemsReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // The store id is read once and shared by every deletion task. Contact items that have
            // no record with the same org id and table name are deleted in Outlook, and only the
            // ones actually deleted leave OlItems.
            var storeId = _outlookRepository.OlFolderData.ContactsTarget.StoreID;
            var missingRecords = OlItems.FindMissingElements(Records, FieldOffsets.OrgId, FieldOffsets.TableName);
            var removed = await ProcessMissingOlItems(missingRecords, storeId, token);
            if (!removed.IsEmpty)
            {
                OlItems = OlItems.Except(removed, new PartialObjectArrayComparer(FieldOffsets.OrgId, FieldOffsets.TableName));
            }
        }

        protected override async Task PerformOlItemReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // Works on the first record only, so Records must not be empty. The mapping is picked
            // by the record's table name, and a default pair is passed if none matches. A null
            // result from QuerySingleAsync leaves OlItems unchanged.
            var record = Records.First();
            var orgTableName = record[record.Length - FieldOffsets.TableName];
            var kv = fieldMappingsPairs.FirstOrDefault(x => object.Equals(x.Key, orgTableName));
            var result = await _contactItemRepository.QuerySingleAsync(kv, record, token);
            if (result == null)
            {
                return;
            }
            OlItems = OlItems.Append(result);
        }

        /// <summary>
        /// Runs the deletions as parallel tasks, at most ten at a time. The loop waits for a free
        /// slot before starting each task, and each task frees its slot in finally, so a thrown
        /// exception does not block later items. Exceptions from the tasks surface from
        /// Task.WhenAll.
        /// </summary>
        private async Task<ConcurrentBag<object[]>> ProcessMissingOlItems(IEnumerable<object[]> missingOlItems, string storeId, CancellationToken token)
        {
            var removedOlItems = new ConcurrentBag<object[]>();
            int maxDegreeOfParallelism = 10;  // Change this to suit your needs and to match your machine capabilities
            var semaphore = new SemaphoreSlim(maxDegreeOfParallelism);
            var tasks = new List<Task>();
            foreach (var olItem in missingOlItems)
            {
                await semaphore.WaitAsync(token);
                tasks.Add(Task.Run(async () =>
                {
                    try
                    {
                        _ = olItem[olItem.Length - FieldOffsets.OrgId];
                        // An item counts as removed only if Outlook returns the contact and Delete
                        // then reports success. If the contact is not found, the item stays in
                        // OlItems.
                        var olContactItem = await _outlookRepository.Get<ContactItem>(olItem, storeId, token);
                        var actionSucceeded = olContactItem is not null;
                        if (actionSucceeded)
                        {
                            actionSucceeded = await _outlookRepository.Delete(olContactItem, token);
                        }
                        if (actionSucceeded)
                        {
                            // A ConcurrentBag is used because several tasks add to it at the same
                            // time.
                            removedOlItems.Add(olItem);
                        }
                    }
                    finally
                    {
                        semaphore.Release();
                    }
                }, token));
            }
            await Task.WhenAll(tasks);
            return removedOlItems;
        }

        /// <summary>
        /// Uses the same throttling scheme as ProcessMissingOlItems, but each task asks the feature
        /// repository to delete the feature by org id and table name.
        /// </summary>
        private async Task<ConcurrentBag<object[]>> ProcessMissingRecords(IEnumerable<object[]> missingRecords, CancellationToken token)
        {
            var removedRecords = new ConcurrentBag<object[]>();
            int maxDegreeOfParallelism = 10;  // Change this to suit your needs and to match your machine capabilities
            var semaphore = new SemaphoreSlim(maxDegreeOfParallelism);
            var tasks = new List<Task>();
            foreach (var record in missingRecords)
            {
                await semaphore.WaitAsync(token);
                tasks.Add(Task.Run(async () =>
                {
                    try
                    {
                        var orgId = record[record.Length - FieldOffsets.OrgId];
                        // Calling ToString on a null table name slot throws NullReferenceException
                        // inside the task, and Task.WhenAll then rethrows it.
                        var orgTableName = record[record.Length - FieldOffsets.TableName].ToString();
                        IDeleteResult result = await _featureRepository.ExecuteDeletingFeatureAsync(orgId, orgTableName, token);
                        // The record leaves Records only when the old feature was deleted and no
                        // new feature exists for it; otherwise it stays.
                        if (result.OldFeatureDeleted && !result.NewFeatureExists)
                        {
                            removedRecords.Add(record);
                        }
                    }
                    finally
                    {
                        semaphore.Release();
                    }
                }, token));
            }
            await Task.WhenAll(tasks);
            return removedRecords;
        }

        /// <summary>
        /// Walks the primaries and sorts each one into two lists, named results and empty, from
        /// which the returned pair is built. Runs on the thread pool. A cancelled token stops the
        /// loop and returns the sets built so far instead of throwing.
        /// </summary>
        private async Task<(List<object[]>, List<object[]>)> GetSets(IEnumerable<object[]> primaries, IEnumerable<object[]> secondaries, Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                var results = new List<object[]>();
                var empty = new List<object[]>();
                // Each mapping table is trimmed once with the Ignore query type name before the
                // loop, so every mismatched pair reuses the trimmed mapping for its table.
                var exclude = QueryType.Ignore.GetName();
                var dictionary = new Dictionary<string, string[,]>();
                foreach (var kv in fieldMappingsPairs)
                {
                    var customed = kv.Value.Exclude(exclude, 1, 0);
                    dictionary.Add(kv.Key, customed);
                }

                foreach (var primary in primaries)
                {
                    if (token.IsCancellationRequested)
                    {
                        break;
                    }

                    // Matching uses object.Equals on the org id and table name slots, so boxed
                    // values of different types, such as an int and a long both holding 5, do not
                    // match. The secondaries are scanned again for each primary.
                    var secondary = secondaries?.FirstOrDefault(x => Equals(x[x.Length - FieldOffsets.OrgId], primary[primary.Length - FieldOffsets.OrgId])
                                                                     && Equals(x[x.Length - FieldOffsets.TableName], primary[primary.Length - FieldOffsets.TableName]));
                    if (secondary is null)
                    {
                        // A primary with no counterpart goes into both lists, with the extra flag
                        // set only for the empty list.
                        AddItem(empty, primary, true);
                        AddItem(results, primary);
                    }
                    else if (!_comparer.Equals(secondary, primary))
                    {
                        // Only pairs that the comparer reports as different reach this point. A
                        // missing or non-DateTime modified-on value throws ArgumentException,
                        // which ends the whole run.
                        var primaryModifiedOn = primary[primary.Length - FieldOffsets.ModifiedOn] is DateTime d1 ? d1 : throw new ArgumentException("primaryModifiedOn");
                        var primaryUnixTime = primaryModifiedOn.ConvertToSeconds();
                        var secondaryModifiedOn = secondary?[secondary.Length - FieldOffsets.ModifiedOn] is DateTime d2 ? d2 : throw new ArgumentException("secondaryModifiedOn");
                        var secondaryUnixTime = secondaryModifiedOn.ConvertToSeconds();
                        // Both modified-on values are compared as the numbers ConvertToSeconds
                        // returns. Under DL the primaries are contact items. A contact item newer
                        // than its record, say 120 against 100, is aligned into a new contact
                        // item. A tie such as 100 and 100, or an older contact item, puts the
                        // record and contact into results.
                        switch (SynchronizationType)
                        {
                            case SyncingType.DL:
                                if (primaryUnixTime > secondaryUnixTime)
                                {
                                    var tableName = secondary[secondary.Length - FieldOffsets.TableName] as string;
                                    var customedFieldMappings = dictionary[tableName];
                                    // AlignOlItem builds newOlItem from the trimmed mapping of the
                                    // record's table, the contact item and the record. The
                                    // dictionary lookup throws KeyNotFoundException if the table
                                    // is not in the mappings.
                                    AlignOlItem(customedFieldMappings, primary, secondary, out object[] newOlItem);
                                    AddItem(empty, new object[][] { newOlItem, secondary });
                                    results.Add(newOlItem);
                                }
                                else if (primaryUnixTime <= secondaryUnixTime)
                                {
                                    AddItem(results, new object[][] { secondary, primary });
                                }
                                break;
                            case SyncingType.UL:
                            case SyncingType.BiDir:
                                // Under UL and BiDir the primaries are records, and ties favour
                                // the record. Equal seconds, say 100 and 100, put the record and
                                // contact item into empty. An older record, such as 100 against
                                // 120, is rebuilt from the contact item by AlignOlItem.
                                if (primaryUnixTime >= secondaryUnixTime)
                                {
                                    AddItem(empty, new object[][] { primary, secondary });
                                }
                                else if (primaryUnixTime < secondaryUnixTime)
                                {
                                    var tableName = primary[primary.Length - FieldOffsets.TableName] as string;
                                    var customedFieldMappings = dictionary[tableName];
                                    AlignOlItem(customedFieldMappings, secondary, primary, out object[] newRecord);
                                    AddItem(results, new object[][] { newRecord, primary });
                                    empty.Add(newRecord);
                                }
                                break;
                        }
                    }
                }
                // The lists are returned in the order that CompareObjects assigns to its tuple
                // positions: under DL empty comes first, and under UL and BiDir results comes
                // first.
                switch (SynchronizationType)
                {
                    case SyncingType.DL:
                        return (empty, results);
                    case SyncingType.UL:
                    case SyncingType.BiDir:
                        return (results, empty);
                    default:
                        throw new NotImplementedException(nameof(SynchronizationType));
                }
            });
        }
    }
}
