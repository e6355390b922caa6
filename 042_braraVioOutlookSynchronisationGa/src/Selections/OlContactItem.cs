using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using ContactItem = Microsoft.Office.Interop.Outlook.ContactItem;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections;

internal partial class OlContactItem : BaseOlItem, IOlContactItem
{
    public OlContactItem(IOrgFeatureRepository featureRepository, IOlContactItemRepository contactItemRepository, IOutlookRepository outlookRepository, IBraraVioRepository braraVioRepository, API.Interfaces.Common.Utilities.Comparers.IOlContactComparer comparer) : base(braraVioRepository)
    {
        _featureRepository = featureRepository;
        _contactItemRepository = contactItemRepository;
        _outlookRepository = outlookRepository;
        _comparer = comparer;
        DataType = "braraVio.Contact";
        _semaphore = new SemaphoreSlim(1);
    }

    /// <summary>
    ///     Retrieves records of the object linked to 'braraVio' based on the field mappings and the username.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair where the key is the identifier for the field mapping,
    ///     and the value is a 2D string array that represents the mapping.
    /// </param>
    /// <param name="userName">Name of user</param>
    /// <param name="token"> Thread cancellation token </param>
    public override async Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
        CancellationToken token)
    {
        // Each sync type fills only its own side. The default throws before the SyncRecords case
        // is reached, so SyncRecords deliberately does nothing here rather than failing.
        switch (SynchronizationType)
        {
            case SyncingType.ReloadRecord:
                await AddRecordAsync(fieldMappingsPair, token);
                break;
            case SyncingType.SyncOlItems:
                await AddRecordsAsync(fieldMappingsPair, userName, token);
                break;
            default:
                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                    SynchronizationType.GetName()));
            case SyncingType.SyncRecords:
                break;
        }
    }

    /// <summary>
    ///     Retrieves Outlook items based on the given field mappings pairs.
    /// </summary>
    /// <param name="fieldMappingsPair">A dictionary containing the field mappings pairs. The key represents the name of the field, and the value represents the mapping.</param>
    /// <param name="token"> Thread cancellation token </param>
    public override async Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
    {
        // Outlook items are loaded only for SyncOlItems. Both other known types skip the load
        // without error.
        switch (SynchronizationType)
        {
            case SyncingType.SyncOlItems:
                await AddOlItems(fieldMappingsPair, token);
                break;
            default:
                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                    SynchronizationType.GetName()));
            case SyncingType.SyncRecords:
            case SyncingType.ReloadRecord:
                break;
        }
    }

    /// <summary>
    ///     Reloads records asynchronously based on the provided synchronization type and field mappings pair.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     Dictionary containing field mappings between a key and an array of strings.
    ///     The key is of type <see cref="string" />, and the array contains two strings representing field names.
    /// </param>
    /// <param name="token"> Thread cancellation token </param>
    public override async Task ReloadRecords(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
    {
        // Record reloads depend on the direction. SyncRecords checks a single item, SyncOlItems
        // prunes all deleted records, and ReloadRecord does nothing.
        switch (SynchronizationType)
        {
            case SyncingType.SyncRecords:
                await PerformRecordReload(fieldMappingsPair, token);
                break;
            case SyncingType.SyncOlItems:
                await PerformRecordsReload(fieldMappingsPair, token);
                break;
            default:
                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                    SynchronizationType.GetName()));
            case SyncingType.ReloadRecord:
                break;
        }
    }

    /// <summary>
    ///     Reloads the Outlook items based on the given synchronization type and field mappings pair.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair containing the field mappings pair used for reloading Outlook items.
    ///     The key is a string representing the field name and the value is a 2-dimensional string array representing the
    ///     mappings.
    /// </param>
    /// <param name="token"> Thread cancellation token </param>
    /// <exception cref="NotImplementedException">
    ///     Thrown when the synchronization type is not implemented.
    /// </exception>
    public override async Task ReloadOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
    {
        // ReloadRecord reloads the one item for the first record, SyncOlItems removes items whose
        // record is gone, and SyncRecords does nothing.
        switch (SynchronizationType)
        {
            case SyncingType.ReloadRecord:
                await PerformOlItemReload(fieldMappingsPair, token);
                break;
            case SyncingType.SyncOlItems:
                await PerformOlItemsReload(fieldMappingsPair, token);
                break;
            default:
                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                    SynchronizationType.GetName()));
            case SyncingType.SyncRecords:
                break;
        }
    }

    /// <summary>
    ///     Compares objects asynchronously.
    /// </summary>
    /// <param name="fieldMappingsPairs">A dictionary containing field mappings pairs.</param>
    /// <param name="token"> Thread cancellation token </param>
    /// <returns>A tuple containing two elements. The first element is the collection of records added or updated, and the second element is the collection of Outlook items added or updated.</returns>
    /// <exception cref="NotImplementedException"> Thrown when the synchronization type is not implemented</exception>
    public override async Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)>
        CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
    {
        switch (SynchronizationType)
        {
            case SyncingType.SyncRecords:
            {
                // For SyncRecords the Outlook items are the primary side. The other two types
                // compare from the records side.
                var (toCreate, toUpdate) = await GetSets(OlItems, Records, fieldMappingsPairs, token);
                return (toCreate, toUpdate);
            }
            case SyncingType.ReloadRecord:
            case SyncingType.SyncOlItems:
            {
                var (toCreate, toUpdate) = await GetSets(Records, OlItems, fieldMappingsPairs, token);
                return (toCreate, toUpdate);
            }
            default:
                throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                    SynchronizationType.GetName()));
        }
    }

    /// <summary>
    ///     Saves multiple records asynchronously.
    /// </summary>
    /// <param name="records">An array of objects representing the records.</param>
    /// <param name="fieldMappingsPair">
    ///     Dictionary containing field mappings between a key and an array of strings.
    ///     The key is of type <see cref="string" />, and the array contains two strings representing field names.
    /// </param>
    /// <param name="userName">Name of user</param>
    /// <param name="token"> Thread cancellation token </param>
    public override async Task SaveRecords(IEnumerable<object[]> records,
        KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
    {
        var logBuilder = new StringBuilder(4096);
        fieldMappingsPair.PrepareTableFieldsLog(logBuilder);

        var fieldKey = fieldMappingsPair.Key;
        // Both empty checks return before anything is saved, so the text appended to logBuilder is
        // never written out.
        if (!records.Any())
        {
            logBuilder.Append(" | Record OIDs: ");
            logBuilder.Append(ResourcesDecoder.NoRecordsToSave);
            return;
        }

        // Filters the rows by the mapping key, so only rows of this table are passed on to the
        // repository.
        var records2Save = GetFilteredObjects(records, fieldKey).ToList();
        if (!records2Save.Any())
        {
            logBuilder.Append(" | Record OIDs: ");
            logBuilder.Append(ResourcesDecoder.NoRecordsToSave);
            return;
        }

        records2Save.PrepareSaveRecordsLog(logBuilder);
        await _featureRepository.ExecuteAsync(records2Save, fieldMappingsPair, userName, token);
    }

    /// <summary>
    ///     Saves the specified Outlook items asynchronously.
    /// </summary>
    /// <param name="olItems">An array of objects representing the Outlook items to be saved.</param>
    /// <param name="fieldMappingsPair">
    ///     Dictionary containing field mappings between a key and an array of strings.
    ///     The key is of type <see cref="string" />, and the array contains two strings representing field names.
    /// </param>
    /// <param name="userName">Name of user</param>
    /// <param name="viewModel">View model of notification icon</param>
    public override async Task SaveOlItems(IEnumerable<object[]> olItems,
        KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
    {
        var logBuilder = new StringBuilder(4096);
        fieldMappingsPair.PrepareOlItemPropsLog(logBuilder, OlItemType.ContactItem.GetName());

        var fieldKey = fieldMappingsPair.Key;
        if (!olItems.Any())
        {
            logBuilder.Append(" | Record IDs: ");
            logBuilder.Append(ResourcesDecoder.NoOlItemsToSave);
            return;
        }

        var items2Save = GetFilteredObjects(olItems, fieldKey).ToList();
        if (!items2Save.Any())
        {
            logBuilder.Append(" | Record IDs: ");
            logBuilder.Append(ResourcesDecoder.NoOlItemsToSave);
            return;
        }

        items2Save.PrepareSaveOlItemsLog(logBuilder);
        await _contactItemRepository.ExecuteAsync(OlItems, items2Save, fieldMappingsPair.Value, viewModel);
    }

    public override async Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems,
        KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
    {
        // Only the first Outlook item and the first record are used. The record must be saved
        // first because its returned id is written into the item before the item is saved.
        if (!olItems.Any())
            return;
        var olItem = olItems.First();
        if (records.Any())
        {
            var record = records.First();
            // The last slot holds the mapping key and the third-from-last holds the organisation
            // id. The item saved below has to carry both.
            olItem[^1] = fieldMappingsPair.Key;
            var orgId = await _featureRepository.ExecuteSingleAsync(record, fieldMappingsPair, userName,
                viewModel.CancellationTokenSource.Token);
            olItem[^3] = orgId;
            await _contactItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
        }
        else
            await _contactItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
    }

    /// <summary>
    ///     Resets the counter in the data source repository.
    /// </summary>
    public override void ResetCounter()
    {
        // Sets the shared repository counter back to zero before a new run.
        _outlookRepository.Counter = 0;
    }

    /// <summary>
    ///     Adds records asynchronously based on the provided field mappings and user name.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     Dictionary containing field mappings between a key and an array of strings.
    ///     The key is of type <see cref="string" />, and the array contains two strings representing field names.
    /// </param>
    /// <param name="userName">Name of user.</param>
    /// <param name="token"> Thread cancellation token.</param>
    protected override async Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
        CancellationToken token)
    {
        var records = await _featureRepository.QueryAsync(fieldMappingsPair, userName, token);
        if (records == null || !records.Any())
            return;

        // Records and OlItems are replaced by new sequences, not changed in place. The semaphore
        // serialises the read and the reassignment so that concurrent loads do not lose each
        // other's rows.
        await _semaphore.WaitAsync(token);
        try
        {
            // Concat is lazy, so the repository result is read again each time Records is
            // enumerated.
            Records = Records.Concat(records);
        }
        finally
        {
            _semaphore.Release();
        }
    }

    /// <summary>
    ///     Executes a single record asynchronously based on the given field mappings and waits for a cancellation.
    /// </summary>
    /// <param name="fieldMappingsKeyValuePair">
    ///     A key-value pair containing the field mappings for the record.
    ///     The key is a string representing the field name, and the value is a 2-dimensional string array containing the
    ///     mapping values.
    /// </param>
    /// <param name="token"> Thread cancellation token </param>
    protected override async Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
        CancellationToken token)
    {
        var record = await _featureRepository.QuerySingleOrDefaultAsync(fieldMappingsKeyValuePair, token);
        if (record == null)
            return;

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
    ///     Adds Outlook items based on the given field mappings pair asynchronously.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A dictionary containing field mappings pairs, where the key is a string representing the
    ///     field name, and the value is a 2-dimensional string array containing the field mappings and their corresponding
    ///     lengths.
    /// </param>
    /// <param name="token"> Thread cancellation token.</param>
    protected override async Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
    {
        var olItems = await _contactItemRepository.QueryAsync(fieldMappingsPair, token);
        if (olItems == null || !olItems.Any())
            return;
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

    /// <summary>
    ///     Performs the reload of records asynchronously.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair containing the field mappings. The key is a string representing the field name,
    ///     and the value is a 2-dimensional string array representing the mapping.
    /// </param>
    /// <param name="token">A cancellation token that can be used to cancel the operation if needed.</param>
    protected override async Task PerformRecordsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
        CancellationToken token)
    {
        // Only records whose last slot matches this mapping key take part, so records of other
        // tables are never treated as missing.
        var relevantRecords = Records.Where(x =>
            Equals(x[^1], fieldMappingsPair.Key));
        if (!relevantRecords.Any())
            return;

        // Records with no Outlook item that matches on the id slot (third from last) and the key
        // slot (last) are deleted in the database. Only the ones actually removed are then taken
        // out of Records.
        var missingRecords = relevantRecords.FindMissingElements(OlItems, 3, 1);
        var removed = await ProcessMissingRecords(missingRecords, token);
        if (!removed.IsEmpty)
            Records = Records.Except(removed, new PartialObjectArrayComparer(3, 1));
    }

    /// <summary>
    ///     Performs the reload of records asynchronously.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair containing the field mappings pairs names as keys
    ///     and table fields as values.
    ///     <example>
    ///         Example entry looks like:
    ///         <example>
    ///             braraVio.Id, ID
    ///         </example>
    ///     </example>
    /// </param>
    /// <param name="token">A cancellation token that can be used to cancel the operation if needed.</param>
    protected override async Task PerformRecordReload(KeyValuePair<string, string[,]> fieldMappingsPair,
        CancellationToken token)
    {
        // Needs at least one Outlook item; with an empty OlItems, First throws
        // InvalidOperationException. A missing id or table label ends the reload without change.
        var olItem = OlItems.First();
        var orgId = olItem[^3];
        var tableLabel = olItem[^1];

        if (orgId == null || tableLabel == null)
            return;
        // ReSharper disable once UnusedVariable
        var storeId = _outlookRepository.OlFolderData.ContactsTarget.StoreID;
        var tableName = tableLabel.ToString()!;

        var table = BraraVioRepository.GetTable(tableName);
        var found = await BraraVioRepository.Find(table, orgId, token, "ID");
        // If the row is no longer in the table, the contact is deleted and dropped from OlItems.
        // The feature check below still runs.
        if (found is not true)
            if (await _contactItemRepository.ExecuteSingleDelete(olItem, token))
                OlItems = OlItems.Except(new List<object[]> { olItem }, new PartialObjectArrayComparer(3, 1));


        // A feature still linked to the id reloads that record. Without one, the contact is
        // deleted here as well.
        var featureRecords = await _featureRepository.QueryAreExistingFeaturesAsync(orgId, tableName, token);
        if (featureRecords)
            await AddRecordAsync(fieldMappingsPair, token);
        else
        {
            if (await _contactItemRepository.ExecuteSingleDelete(olItem, token))
                OlItems = OlItems.Except(new List<object[]> { olItem }, new PartialObjectArrayComparer(3, 1));
        }
    }

    /// <summary>
    ///     Performs the reload of Outlook Items based on the given field mappings pair.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair containing the field mappings pair used for reloading Outlook items.
    ///     The key is a string representing the field name and the value is a 2-dimensional string array representing the
    ///     mappings.
    /// </param>
    /// <param name="token">A cancellation token that can be used to cancel the operation if needed.</param>
    protected override async Task PerformOlItemsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
        CancellationToken token)
    {
        var relevantOlItems = OlItems.Where(x =>
            Equals(x[^1], fieldMappingsPair.Key));
        if (!relevantOlItems.Any())
            return;
        var storeId = _outlookRepository.OlFolderData.ContactsTarget.StoreID;

        // Items whose record is gone are deleted from the contacts store. Only the ones that were
        // found and deleted leave OlItems.
        var missingOlItems = relevantOlItems.FindMissingElements(Records, 3, 1);
        var removedOlItems = await ProcessMissingOlItems(missingOlItems, storeId, token);
        if (!removedOlItems.IsEmpty)
            OlItems = OlItems.Except(removedOlItems, new PartialObjectArrayComparer(3, 1));
    }

    /// <summary>
    ///     Performs the reload of a single Outlook item for the first record.
    /// </summary>
    /// <param name="fieldMappingsPair">
    ///     A key-value pair containing the field mappings pair used for reloading the Outlook item.
    /// </param>
    /// <param name="token">A cancellation token that can be used to cancel the operation if needed.</param>
    protected override async Task PerformOlItemReload(KeyValuePair<string, string[,]> fieldMappingsPair,
        CancellationToken token)
    {
        // Needs at least one record; First throws when Records is empty.
        var record = Records.First();
        var olItem = await _contactItemRepository.QuerySingleAsync(fieldMappingsPair, record, token);
        if (olItem == null)
        {
            var orgId = record[^3];
            var tableName = record[^1].ToString();
            var deleteResult = await _featureRepository.ExecuteDeletingFeatureAsync(orgId, tableName, token);
            // When the Outlook item is missing, the feature is deleted. Unless the result reports
            // -1, Records is cleared, so nothing is compared afterwards.
            if (deleteResult.OldFeatureNotFound != -1)
                Records = new List<object[]>();
            return;
        }

        OlItems = OlItems.Append(olItem);
    }

    /// <summary>
    /// At most ten deletions run at a time. Waiting on the semaphore before each Task.Run keeps the
    /// loop from starting more. An item that cannot be found or deleted is simply left out of the
    /// result.
    /// </summary>
    private async Task<ConcurrentBag<object[]>> ProcessMissingOlItems(IEnumerable<object[]> missingOlItems,
        string storeId, CancellationToken token)
    {
        var removedOlItems = new ConcurrentBag<object[]>();
        var maxThreads = 10;
        var semaphore = new SemaphoreSlim(maxThreads);
        var tasks = new List<Task>();

        foreach (var olItem in missingOlItems)
        {
            await semaphore.WaitAsync(token);
            tasks.Add(Task.Run(async () =>
            {
                try
                {
                    // ReSharper disable once UnusedVariable
                    var orgId = olItem[^3];
                    // A null result means the contact no longer exists in the store, so no delete
                    // is attempted and the item stays in the list.
                    var item = await _outlookRepository.Get<ContactItem>(olItem, storeId, token);
                    var success = item != null;
                    if (success)
                        success = await _outlookRepository.Delete(item, token);
                    if (success)
                        removedOlItems.Add(olItem);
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
    /// Same ten-way limit as for Outlook items. A record counts as removed only if its old feature
    /// was deleted and no new feature exists, so nothing is dropped while a replacement is still
    /// linked.
    /// </summary>
    private async Task<ConcurrentBag<object[]>> ProcessMissingRecords(IEnumerable<object[]> missingRecords,
        CancellationToken token)
    {
        var removedRecords = new ConcurrentBag<object[]>();
        var maxThreads = 10;
        var semaphore = new SemaphoreSlim(maxThreads);
        var tasks = new List<Task>();

        foreach (var record in missingRecords)
        {
            await semaphore.WaitAsync(token);
            tasks.Add(Task.Run(async () =>
            {
                try
                {
                    var oldId = record[^3];
                    var contactOl = record[^1].ToString()!;
                    var deleteResult = await _featureRepository.ExecuteDeletingFeatureAsync(oldId!, contactOl, token);
                    // If both conditions are not met, the record stays in Records, even when the
                    // old feature was deleted.
                    if (deleteResult.OldFeatureDeleted && !deleteResult.NewFeatureExists)
                        removedRecords.Add(record);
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
    ///     Asynchronously gets two sets of object arrays based on the given primary and secondary array collections.
    /// </summary>
    /// <param name="primaries">The collection of primary object arrays.</param>
    /// <param name="secondaries">The collection of secondary object arrays.</param>
    /// <param name="fieldMappingsPairs">
    ///     The dictionary containing field mappings pairs for the primary and secondary records.
    ///     The key of the dictionary represents the name of the primary record and the value represents the field mappings
    ///     pair.
    /// </param>
    /// <param name="token">The cancellation token used to cancel the operation.</param>
    /// <returns>A task that represents the asynchronous operation. The task's result is a tuple containing two lists of object arrays.</returns>
    /// <exception cref="ArgumentException">Raised when the value of primaryModifiedOn or secondaryModifiedOn is not a DateTime.</exception>
    /// <exception cref="NotImplementedException">Raised when the value of SynchronizationType is not implemented.</exception>
    private async Task<(List<object[]> itemsFirst, List<object[]> itemsSecond)> GetSets(
        IEnumerable<object[]> primaries,
        IEnumerable<object[]> secondaries, Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
    {
        // Runs the whole comparison on a pool thread, so a large set does not block the caller.
        // Cancellation only stops the loop between primaries; the lists built so far are still
        // returned.
        return await Task.Run(() =>
        {
            List<object[]> c_ToUpdate = [];
            List<object[]> c_ToCreate = [];

            // Drops the rows keyed by this query-type name from every mapping before the
            // comparison, so these rows are ignored while aligning fields.
            var key = QueryType.FindFeatures.GetName();
            var fieldMapsPairs = new Dictionary<string, string[,]>();
            foreach (var fieldMappingsPair in fieldMappingsPairs)
            {
                var value = fieldMappingsPair.Value.Exclude(key, 1, 0);
                fieldMapsPairs.Add(fieldMappingsPair.Key, value);
            }

            foreach (var primary in primaries)
            {
                if (token.IsCancellationRequested)
                    break;
                // Pairs items only when both the id in the third-from-last slot and the mapping
                // key in the last slot match. With several matches, the first one wins. A null
                // secondaries collection makes every primary a new entry.
                var secondary =
                    secondaries?.FirstOrDefault(x => Equals(x[^3], primary[^3]) && Equals(x[^1], primary[^1]));

                switch (secondary)
                {
                    // With no counterpart, the primary goes into both lists: once through the
                    // create overload and once through the update overload with false.
                    case null:
                        AddItem(c_ToCreate, primary, true);
                        AddItem(c_ToUpdate, primary, false);
                        break;
                    // Rows the comparer treats as equal fall through to the default branch and
                    // produce no output.
                    case var _ when !_comparer.Equals(secondary, primary):
                    {
                        // The fourth-from-last slot must hold the last-modified DateTime on both
                        // sides. Any other type, null included, throws ArgumentException and
                        // aborts the comparison.
                        var primaryModifiedOn = primary[^4];
                        if (primaryModifiedOn is DateTime primaryDateTime)
                        {
                        }
                        else
                            throw new ArgumentException(nameof(primaryModifiedOn));

                        // Times are compared after conversion to seconds, so edits less than a
                        // second apart count as simultaneous.
                        var primaryTime = primaryDateTime.ConvertToSeconds();


                        var secondaryModifiedOn = secondary?[^4];
                        if (secondaryModifiedOn is DateTime secondaryDateTime)
                        {
                        }
                        else
                            throw new ArgumentException(nameof(secondaryModifiedOn));

                        var secondaryTime = secondaryDateTime.ConvertToSeconds();

                        switch (SynchronizationType)
                        {
                            case SyncingType.SyncRecords:
                            {
                                // The Outlook item is strictly newer, so it is reshaped to the
                                // record's layout, paired with the record, and also queued on its
                                // own. A tie goes to the else branch, so an equal time keeps the
                                // record side.
                                if (primaryTime > secondaryTime)
                                {
                                    // The last slot must be a string key present in the mapping
                                    // dictionary, or the lookup throws KeyNotFoundException.
                                    var orgType = secondary[^1] as string;
                                    var fieldMaps = fieldMapsPairs[orgType!];
                                    AlignOlItem(fieldMaps, primary, secondary, out var primary2);
                                    AddItem(c_ToCreate, [primary2, secondary]);
                                    c_ToUpdate.Add(primary2);
                                }
                                else if (primaryTime <= secondaryTime)
                                    AddItem(c_ToUpdate, [secondary, primary]);

                                break;
                            }
                            case SyncingType.ReloadRecord:
                            case SyncingType.SyncOlItems:
                            {
                                // Here a tie favours the record side, the reverse of the
                                // SyncRecords rule above.
                                if (primaryTime >= secondaryTime)
                                {
                                    AddItem(c_ToCreate, [primary, secondary]);
                                }
                                else if (primaryTime < secondaryTime)
                                {
                                    var orgType = primary[^1] as string;
                                    var fieldMaps = fieldMapsPairs[orgType!];
                                    AlignOlItem(fieldMaps, secondary, primary, out var primary2);
                                    AddItem(c_ToUpdate, [primary2, primary]);
                                    c_ToCreate.Add(primary2);
                                }

                                break;
                            }
                        }

                        break;
                    }
                    default:
                        // ReSharper disable once LoopDoesNotEndOnContinue
                        continue;
                }
            }

            // The lists are swapped for record-driven syncs, so callers always get records first
            // and Outlook items second.
            switch (SynchronizationType)
            {
                case SyncingType.SyncRecords:
                {
                    return (c_ToCreate, c_ToUpdate);
                }
                case SyncingType.ReloadRecord:
                case SyncingType.SyncOlItems:
                {
                    return (c_ToUpdate, c_ToCreate);
                }
                default:
                    throw new NotImplementedException($"{nameof(SynchronizationType)}");
            }
        });
    }
}
