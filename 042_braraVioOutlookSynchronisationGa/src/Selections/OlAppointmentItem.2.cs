/*
 * Holds two in-memory sets of appointment rows: activity records from the braraVio database
 * (Records) and Outlook appointment items (OlItems). It loads them, reconciles one side against
 * the other and writes changes back, and SynchronizationType decides which steps run in each
 * phase. Each row is an object array whose trailing slots form its key: the last element is the
 * table or mapping key, the third-from-last is the org ID, and the fourth-from-last is a
 * modification DateTime. Callers load with RetrieveRecords/RetrieveOlItems, repair gaps with the
 * Reload methods, split rows with CompareObjects and persist with the Save methods. Each change
 * reassigns Records or OlItems to a new LINQ sequence.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using static braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System.SysArray;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using static braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio.OrgProperties;
using static braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System.SysEnumeration;
using static braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook.OlAppointment;
using static braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System.SysDateTime;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using OlInterop = Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System.Collections;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal partial class OlAppointmentItem : BaseOlItem, IOlAppointmentItem
    {
        /// <summary>
        /// Repositories are stored for later use; the shared comparer decides in GetSets whether
        /// two matched rows differ.
        /// </summary>
        public OlAppointmentItem(IOrgActivityRepository activityRepository, IBraraVioRepository braraVioRepository, IOlAppointmentItemRepository olAppointmentItemRepository, IOutlookRepository outlookRepository, IEqualityComparer<object[]> comparer) : base(braraVioRepository)
        {
            _activityRepository = activityRepository;
            _olAppointmentItemRepository = olAppointmentItemRepository;
            _outlookRepository = outlookRepository;
            _comparer = comparer;
            DataType = "braraVio.Appointment";
            // One-slot semaphore used as an async lock around the Concat/Append reassignments of
            // Records and OlItems in the Add methods.
            _semaphore = new SemaphoreSlim(1);
        }

        #region Public Methods

        /// <summary>
        /// ActivitiesToOutlook loads a single record, NSyncronization loads every record for the
        /// mapping, and OutlookToActivities loads nothing here; any other mode throws
        /// NotImplementedException with a localized message.
        /// </summary>
        public override async Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.OutlookToActivities: break;
                case SyncingType.ActivitiesToOutlook: { await AddRecordAsync(fieldMappingsPair, token); break; }
                case SyncingType.NSyncronization: { await AddRecordsAsync(fieldMappingsPair, userName, token); break; }
                default: throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SysEnum.GetName(SynchronizationType)));
            }
        }

        /// <summary>
        /// Outlook items are loaded here only in NSyncronization mode; both one-way modes leave
        /// OlItems untouched.
        /// </summary>
        public override async Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.OutlookToActivities:
                case SyncingType.ActivitiesToOutlook: break;
                case SyncingType.NSyncronization: { await AddOlItems(fieldMappingsPair, token); break; }
                default: throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SysEnum.GetName(SynchronizationType)));
            }
        }

        /// <summary>
        /// OutlookToActivities reloads the one record behind the first Outlook item,
        /// NSyncronization reconciles all records against OlItems, and ActivitiesToOutlook does
        /// nothing here.
        /// </summary>
        public override async Task ReloadRecords(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.OutlookToActivities: { await PerformRecordReload(fieldMappingsPairs, token); break; }
                case SyncingType.ActivitiesToOutlook: break;
                case SyncingType.NSyncronization: { await PerformRecordsReload(fieldMappingsPairs, token); break; }
                default: throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SysEnum.GetName(SynchronizationType)));
            }
        }

        /// <summary>
        /// Mirror of ReloadRecords: ActivitiesToOutlook fetches the Outlook item for the first
        /// record, and NSyncronization reconciles all Outlook items against Records.
        /// </summary>
        public override async Task ReloadOlItems(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.OutlookToActivities: break;
                case SyncingType.ActivitiesToOutlook: { await PerformOlItemReload(fieldMappingsPairs, token); break; }
                case SyncingType.NSyncronization: { await PerformOlItemsReload(fieldMappingsPairs, token); break; }
                default: throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SysEnum.GetName(SynchronizationType)));
            }
        }

        /// <summary>
        /// The arguments to GetSets are swapped by mode: in OutlookToActivities the Outlook items
        /// are the primaries, otherwise the database records are. GetSets also orders its returned
        /// pair by mode.
        /// </summary>
        public override async Task<(IEnumerable<object[]>, IEnumerable<object[]>)> CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.OutlookToActivities:
                    { var x = await GetSets(OlItems, Records, fieldMappingsPairs, token); return (x.Item1, x.Item2); }

                case SyncingType.ActivitiesToOutlook:
                case SyncingType.NSyncronization:
                    { var x = await GetSets(Records, OlItems, fieldMappingsPairs, token); return (x.Item1, x.Item2); }

                default: throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, SysEnum.GetName(SynchronizationType)));
            }
        }

        /// <summary>
        /// Returns early on empty input or when filtering by the mapping key leaves nothing. ToList
        /// materializes the filter once, so the emptiness check and the save do not run it twice.
        /// </summary>
        public override async Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            if (!records.Any())
                return;

            string setting = fieldMappingsPair.Key;
            ICollection<object[]> recordsForSave = GetFilteredObjects(records, setting).ToList();
            if (!recordsForSave.Any())
                return;

            await _activityRepository.ExecuteAsync(recordsForSave, fieldMappingsPair, token);
        }

        public override async Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            if (!olItems.Any())
                return;

            string setting = fieldMappingsPair.Key;
            ICollection<object[]> olItemsForSave = GetFilteredObjects(olItems, setting).ToList();
            if (!olItemsForSave.Any())
                return;

            // The whole OlItems set goes along with the filtered rows, and only the field-mapping
            // array is passed, not its key.
            await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItemsForSave, fieldMappingsPair.Value, viewModel);
        }

        /// <summary>
        /// Only the first Outlook item is used. When a record exists, it is saved first, and its
        /// returned activity ID is written into the Outlook row before that row is saved, linking
        /// the appointment to the activity. With no record, the Outlook rows are saved unchanged.
        /// </summary>
        public override async Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel)
        {
            if (!olItems.Any()) return;

            object[] olItem = olItems.First();

            if (records.Any())
            {
                object[] record = records.First();
                // The last slot is the same one read as the table name elsewhere, so the saved
                // item carries its mapping key.
                olItem[olItem.Length - 1] = fieldMappingsPair.Key;

                string activityId = await _activityRepository.ExecuteSingleAsync(record, fieldMappingsPair, viewModel.CancellationTokenSource.Token);

                // The third-from-last slot is the org ID slot that GetSets and the reload methods
                // match on.
                olItem[olItem.Length - 3] = activityId;

                // The olItem array was changed in place, so this call passes the same olItems
                // sequence that now holds the key and activity ID.
                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }
            else
            {
                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }
        }

        /// <summary>
        /// Zeroes the Outlook repository's shared counter before a new run.
        /// </summary>
        public override void ResetCounter()
        {
            _outlookRepository.Counter = 0;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// A null or empty query result returns without taking the lock. WaitAsync honours the
        /// token, so cancellation throws before Records is touched.
        /// </summary>
        protected override async Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            IEnumerable<object[]> sequence = await _activityRepository.QueryAsync(fieldMappingsPair, token);
            if (sequence == null || !sequence.Any()) return;

            await _semaphore.WaitAsync(token);
            try
            {
                Records = Records.Concat(sequence);
            }
            finally
            {
                _ = _semaphore.Release();
            }
        }

        /// <summary>
        /// A null result means no matching record, and nothing is appended.
        /// </summary>
        protected override async Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair, CancellationToken token)
        {
            object[] array = await _activityRepository.QuerySingleOrDefaultAsync(fieldMappingsKeyValuePair, token);

            if (array == null) return;

            await _semaphore.WaitAsync(token);
            try
            {
                Records = Records.Append(array);
            }
            finally
            {
                _ = _semaphore.Release();
            }
        }

        /// <summary>
        /// Outlook items are queried only inside the date window that GetFilter builds from the
        /// mapped table's properties, and the result is concatenated under the lock.
        /// </summary>
        protected override async Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            string condition = GetFilter(fieldMappingsPair.Key);
            IEnumerable<object[]> array = await _olAppointmentItemRepository.QueryAsync(fieldMappingsPair, condition, token);

            if (array == null || !array.Any()) return;

            await _semaphore.WaitAsync(token);
            try
            {
                OlItems = OlItems.Concat(array);
            }
            finally
            {
                _ = _semaphore.Release();
            }
        }

        /// <summary>
        /// FindMissingElements is called with Records and OlItems and tail offsets 3 and 1, the org
        /// ID and table name slots. Appointments found for its result are appended to OlItems. Rows
        /// in the removal set are then dropped from Records by the same two-slot key.
        /// </summary>
        protected override async Task PerformRecordsReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            IEnumerable<object[]> missingAppointmentItems = FindMissingElements(Records, OlItems, 3, 1);
            (ConcurrentBag<object[]> creationSet, ConcurrentBag<object[]> removalSet) = await ProcessMissingRecords(missingAppointmentItems, fieldMappingsPairs, token);

            if (!creationSet.IsEmpty)
                OlItems = OlItems.Concat(creationSet);

            if (!removalSet.IsEmpty)
                Records = Records.Except(removalSet, new PartialObjectArrayComparer(3, 1));
        }

        /// <summary>
        /// Works on the first Outlook item only; First throws when OlItems is empty. For a row
        /// ending [..., "42", x, "Appointments"], orgId is "42" and orgTableName is "Appointments".
        /// That table is searched by ID. A hit reloads the record through the mapping with the same
        /// key, and a miss deletes the appointment and removes it from OlItems.
        /// </summary>
        protected override async Task PerformRecordReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            object[] array = OlItems.First();

            const int orgIdIndex = 3;
            const int orgTableNameIndex = 1;

            var orgId = array[array.Length - orgIdIndex];
            var orgTableName = array[array.Length - orgTableNameIndex];

            // A row without an org ID or table name is not linked to a database record, so nothing
            // is reloaded or deleted.
            if (orgId == null || orgTableName == null) return;

            Table table = _braraVioRepository.GetTable(orgTableName.ToString());

            bool? recordFound = await _braraVioRepository.Find(table, orgId, token, "ID");

            // Find returns a nullable bool, and both null and false lead to the delete branch.
            if (recordFound.HasValue && recordFound.Value)
            {
                // FirstOrDefault yields a default pair with null key and value when no mapping key
                // equals the table name.
                KeyValuePair<string, string[,]> kvp = fieldMappingsPairs.FirstOrDefault(x => object.Equals(x.Key, orgTableName));
                await AddRecordAsync(kvp, token);
            }
            else
            {
                bool result = await _olAppointmentItemRepository.ExecuteSingleDelete(array, token);
                // The item is removed from OlItems only after Outlook reports a successful delete,
                // matching on org ID and table name rather than on reference.
                if (result)
                    OlItems = OlItems.Except(new List<object[]> { array }, new PartialObjectArrayComparer(orgIdIndex, orgTableNameIndex));
            }
        }

        /// <summary>
        /// Resolves the target store ID and one Table per mapping key before any parallel work, so
        /// tasks only read them from a dictionary. Records found for missing Outlook items are
        /// appended to Records, and deleted items are dropped from OlItems by org ID and table
        /// name.
        /// </summary>
        protected override async Task PerformOlItemsReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            string storeId = _outlookRepository.OlFolderData.AppointmentsTarget.StoreID;
            var tablesDict = fieldMappingsPairs.ToDictionary(pair => pair.Key, pair => _braraVioRepository.GetTable(pair.Key));

            var missingOlItems = FindMissingElements(OlItems, Records, 3, 1);
            (ConcurrentBag<object[]> creationSet, ConcurrentBag<object[]> removalSet) = await ProcessMissingOlItems(missingOlItems, fieldMappingsPairs, tablesDict, storeId, token);

            if (!creationSet.IsEmpty)
                Records = Records.Concat(creationSet);

            if (!removalSet.IsEmpty)
                OlItems = OlItems.Except(removalSet, new PartialObjectArrayComparer(3, 1));
        }

        /// <summary>
        /// Uses the first record only; First throws when Records is empty. The record's last slot
        /// selects the mapping. A null query result adds nothing to OlItems.
        /// </summary>
        protected override async Task PerformOlItemReload(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            object[] array = Records.First();

            var orgTableName = array[array.Length - 1];
            var kvp = fieldMappingsPairs.FirstOrDefault(x => object.Equals(x.Key, orgTableName));
            object[] olItem = await _olAppointmentItemRepository.QuerySingleAsync(kvp, array, token);

            if (olItem == null) return;

            OlItems = OlItems.Append(olItem);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Reads the past and future day counts from the table's properties and asks
        /// GetDateRangeToString for two bounds around DateTime.UtcNow. The filter needs both Start
        /// and End inside the window, so an appointment that crosses either bound is left out.
        /// </summary>
        private string GetFilter(string tableName)
        {
            (int past, int future) = FetchDaysFromProperties(_braraVioRepository.GetTable(tableName).Properties);
            string[] array = GetDateRangeToString(DateTime.UtcNow, past, future);
            return $"[Start] >= '{array[0]}' AND [End] <= '{array[1]}'";
        }

        /// <summary>
        /// For each missing Outlook item, checks whether its org record still exists. If it does,
        /// the record is queried into newRecords; if not, the appointment is deleted from Outlook
        /// and listed for removal. At most ten tasks run at once.
        /// </summary>
        private async Task<(ConcurrentBag<object[]>, ConcurrentBag<object[]>)> ProcessMissingOlItems(IEnumerable<object[]> missingOlItems, Dictionary<string, string[,]> fieldMappingsPairs, Dictionary<string, Table> tablesDict, string storeId, CancellationToken token)
        {
            var newRecords = new ConcurrentBag<object[]>();
            var removedOlItems = new ConcurrentBag<object[]>();

            const int maxConcurrency = 10;
            var semaphore = new SemaphoreSlim(maxConcurrency);
            var tableLock = new SemaphoreSlim(1);
            var tasks = new List<Task>();

            foreach (var olItem in missingOlItems)
            {
                // The slot is taken in the loop and released in the task's finally block, so the
                // loop waits whenever ten tasks are running. Cancellation during this wait throws
                // out of the loop.
                await semaphore.WaitAsync(token);

                tasks.Add(Task.Run(async () =>
                {
                    try
                    {
                        token.ThrowIfCancellationRequested();
                        var orgId = olItem[olItem.Length - 3];
                        var tableName = olItem[olItem.Length - 1].ToString();

                        // When the key is missing from tablesDict, table stays null and is passed
                        // to Find and the repository as is.
                        tablesDict.TryGetValue(tableName, out var table);
                        // Find moves the table's cursor and the query reads the shared
                        // repository's Table and that cursor, while up to 10 tasks run at once.
                        // Both happen under tableLock, so each query reads its own record.
                        await tableLock.WaitAsync(token);
                        try
                        {
                        var recordFound = await _braraVioRepository.Find(table, orgId, token, "ID");

                        if (recordFound.HasValue && recordFound.Value)
                        {
                            var kvp = fieldMappingsPairs.FirstOrDefault(x => object.Equals(x.Key, tableName));
                            // Assigned after Find and still under tableLock, so no other task can
                            // swap the shared Table before this query reads it.
                            _braraVioRepository.Table = table;
                            var newRecord = await _activityRepository.QuerySingleOrDefaultAsync(kvp, token);
                            if (newRecord != null) newRecords.Add(newRecord);
                        }
                        else
                        {
                            var appointmentItem = await _outlookRepository.Get<OlInterop.AppointmentItem>(olItem, storeId, token);
                            // An item that cannot be resolved in the store is neither deleted nor
                            // counted as removed.
                            var removed = appointmentItem != null && await _outlookRepository.Delete(appointmentItem, token);

                            if (removed) removedOlItems.Add(olItem);
                        }
                        }
                        finally
                        {
                            tableLock.Release();
                        }
                    }
                    finally
                    {
                        semaphore.Release();
                    }
                }, token));
            }

            // The bags are concurrent because tasks add to them in parallel. An exception from any
            // task surfaces from this await.
            await Task.WhenAll(tasks);
            return (newRecords, removedOlItems);
        }

        /// <summary>
        /// For each missing record, searches the target folder for a matching appointment and maps
        /// any match into an Outlook row using the record's own table mapping. Unlike
        /// ProcessMissingOlItems, no table lock is taken, and no task adds to removedRecords.
        /// </summary>
        private async Task<(ConcurrentBag<object[]>, ConcurrentBag<object[]>)> ProcessMissingRecords(IEnumerable<object[]> missingRecords, Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            var newOlItems = new ConcurrentBag<object[]>();
            var removedRecords = new ConcurrentBag<object[]>();

            const int maxConcurrency = 10;
            var semaphore = new SemaphoreSlim(maxConcurrency);
            var tasks = new List<Task>();
            var targetFolder = _outlookRepository.OlFolderData.AppointmentsTarget;

            foreach (var record in missingRecords)
            {
                await semaphore.WaitAsync(token);

                tasks.Add(Task.Run(async () =>
                {
                    try
                    {
                        token.ThrowIfCancellationRequested();
                        var orgId = record[record.Length - 3];
                        string tableName = record[record.Length - 1].ToString();

                        var item = await _outlookRepository.Find<OlInterop.AppointmentItem>(targetFolder, record, token);
                        if (item != null)
                        {
                            // The indexer throws KeyNotFoundException when the record's table key
                            // has no mapping.
                            string[,] vaPairs = fieldMappingsPairs[tableName];
                            object[] olItem = (await MapItemToArray(item, vaPairs, orgId, tableName, token))?.ToArray();
                            if (olItem != null) newOlItems.Add(olItem);
                        }
                    }
                    finally
                    {
                        semaphore.Release();
                    }
                }, token));
            }

            await Task.WhenAll(tasks);
            return (newOlItems, removedRecords);
        }

        /// <summary>
        /// Runs on the thread pool and splits primaries into a creation set and a removal set. Rows
        /// are paired by org ID and table key. A primary with no partner goes into removal, and in
        /// OutlookToActivities into creation too. Matched rows that _comparer sees as unequal are
        /// settled by modification time. Cancellation stops the loop and returns the sets gathered
        /// so far instead of throwing.
        /// </summary>
        private async Task<(List<object[]>, List<object[]>)> GetSets(IEnumerable<object[]> primaries, IEnumerable<object[]> secondaries, Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                var creationSet = new List<object[]>();
                var removalSet = new List<object[]>();

                object[] primary = primaries.FirstOrDefault();
                OlInterop.Folder targetFolder = _outlookRepository.OlFolderData.AppointmentsTarget;

                // Returns two empty lists when there are no primaries or no target folder.
                if (primary == null || targetFolder == null) return (creationSet, removalSet);

                // The first primary's key picks the mapping for every row. A null key falls back
                // to the first mapping in the dictionary.
                string setting = primary[primary.Length - 1]?.ToString();
                string[,] vaPairs;
                if (setting == null)
                {
                    var keyValuePair = fieldMappingsPairs.FirstOrDefault();
                    vaPairs = keyValuePair.Value;
                }
                else
                    vaPairs = fieldMappingsPairs[setting];

                string queryType = SysEnum.GetName(QueryType.ConditionalSelectionQuery);
                // outlookPairs is the mapping without its ConditionalSelectionQuery entries, and
                // it is used only for aligning rows.
                string[,] outlookPairs = vaPairs.Exclude(queryType, 1, 0);

                foreach (var primary1 in primaries)
                {
                    if (token.IsCancellationRequested) break;

                    // A null secondaries sequence leaves every secondary null, so every primary is
                    // handled as unmatched.
                    var secondary = secondaries?.FirstOrDefault(x => object.Equals(x[x.Length - 3], primary1[primary1.Length - 3]) && object.Equals(x[x.Length - 1], primary1[primary1.Length - 1]));

                    if (secondary == null)
                    {
                        AddItem(removalSet, primary1, true);

                        if (object.Equals(SynchronizationType, SyncingType.OutlookToActivities))
                            AddItem(creationSet, primary1);
                    }
                    else if (!_comparer.Equals(secondary, primary1))
                    {
                        // A modification time that is not a DateTime, on either side, aborts the
                        // whole comparison with ArgumentException.
                        var primaryModifiedOn = primary1[primary1.Length - 4];
                        double primarySeconds;

                        if (primaryModifiedOn is DateTime primaryModifiedOnTyped)
                        {
                            primarySeconds = primaryModifiedOnTyped.ConvertToSeconds();
                        }
                        else
                        {
                            throw new ArgumentException(@"primaryModifiedOn");
                        }

                        var secondaryModifiedOn = secondary?[secondary.Length - 4];
                        double secondarySeconds;

                        if (secondaryModifiedOn is DateTime secondaryModifiedOnTyped)
                        {
                            secondarySeconds = secondaryModifiedOnTyped.ConvertToSeconds();
                        }
                        else
                        {
                            throw new ArgumentException(@"secondaryModifiedOn");
                        }

                        switch (SynchronizationType)
                        {
                            // Here the primary is the Outlook item. A strictly newer Outlook item
                            // is aligned onto the record's shape and queued both ways. Otherwise
                            // the record wins, so a tie favours the database record.
                            case SyncingType.OutlookToActivities:
                                {
                                    if (primarySeconds > secondarySeconds)
                                    {
                                        AlignOlItem(outlookPairs, primary1, secondary, out object[] alignedMissingOlItem);

                                        AddItem(removalSet, primary1, alignedMissingOlItem);
                                        creationSet.Add(alignedMissingOlItem);
                                    }
                                    else if (primarySeconds <= secondarySeconds)
                                    {
                                        AddItem(creationSet, secondary, primary1);
                                    }

                                    break;
                                }

                            // Here the primary is the database record, and it wins when newer or
                            // equal, so a tie again favours the record. A newer Outlook item is
                            // aligned against it and queued in both sets.
                            case SyncingType.ActivitiesToOutlook:
                            case SyncingType.NSyncronization:
                                {
                                    if (primarySeconds >= secondarySeconds)
                                    {
                                        AddItem(removalSet, primary1, secondary);
                                    }
                                    else if (primarySeconds < secondarySeconds)
                                    {
                                        AlignOlItem(outlookPairs, secondary, primary1, out object[] alignedMissingOlItem);

                                        AddItem(creationSet, alignedMissingOlItem, primary1);
                                        removalSet.Add(alignedMissingOlItem);
                                    }

                                    break;
                                }

                            default: break;
                        }
                    }
                }

                // OutlookToActivities returns the removal set first, so every mode hands callers
                // the same order even though primaries and secondaries are swapped.
                switch (SynchronizationType)
                {
                    case SyncingType.OutlookToActivities: return (removalSet, creationSet);
                    case SyncingType.ActivitiesToOutlook:
                    case SyncingType.NSyncronization: return (creationSet, removalSet);
                    default: throw new NotImplementedException("SynchronizationType");
                }
            });
        }

        #endregion
    }
}
