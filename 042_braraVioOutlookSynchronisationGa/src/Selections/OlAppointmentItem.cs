/*
 * Synchronises appointments between database activity records and Outlook appointment items using
 * two in-memory sets of object arrays: Records, filled from the activity repository, and OlItems,
 * filled from the Outlook repository. In each array the last slot holds the table name, the third
 * from the end the org ID and the fourth from the end the modification date, and rows on the two
 * sides are matched by org ID and table name. SynchronizationType selects the path: Both loads
 * whole sets from each side, Duplicates starts from a single database record, and LocalUpdate
 * starts from the first Outlook row already in OlItems. The Retrieve methods load the sets and the
 * Reload methods resolve rows that have no partner. CompareObjects then decides which side is
 * newer for each pair, and the Save methods persist the resulting lists. The Add methods and
 * ProcessMissingOlItems use the one-slot _semaphore to serialise their work on shared state.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using AppointmentItem = Microsoft.Office.Interop.Outlook.AppointmentItem;
using Exception = System.Exception;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal partial class OlAppointmentItem : BaseOlItem, IOlAppointmentItem
    {
        /// <summary>
        /// Stores the repositories and comparer and creates _semaphore with a single slot. The Add
        /// methods hold it while they replace Records or OlItems, and ProcessMissingOlItems holds
        /// it around each database and Outlook round trip.
        /// </summary>
        public OlAppointmentItem(IOrgActivityRepository activityRepository,
            IBraraVioRepository braraVioRepository,
            IOlAppointmentItemRepository olAppointmentItemRepository,
            IOutlookRepository outlookRepository, IOlAppointmentComparer comparer) : base(braraVioRepository)
        {
            _activityRepository = activityRepository;
            _olAppointmentItemRepository = olAppointmentItemRepository;
            _outlookRepository = outlookRepository;
            _comparer = comparer;
            DataType = "braraVio.Appointment";
            _semaphore = new SemaphoreSlim(1);
        }

        /// <summary>
        /// Loads database rows for one table into Records. Duplicates fetches a single row and Both
        /// fetches every matching row. LocalUpdate loads nothing here, because PerformRecordReload
        /// adds its record later.
        /// </summary>
        public override async Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token)
        {
            try
            {
                switch (SynchronizationType)
                {
                    case SyncingType.Duplicates:
                        await AddRecordAsync(fieldMappingsPair, token);
                        break;
                    case SyncingType.Both:
                        await AddRecordsAsync(fieldMappingsPair, userName, token);
                        break;
                    case SyncingType.LocalUpdate:
                        break;
                    default:
                        throw new NotImplementedException(
                            string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                }
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                // A COM failure is reported with only the table name as the message, which tells
                // the caller which mapping failed.
                throw new Exception(fieldMappingsPair.Key);
            }
            catch (Exception ex)
            {
                // Every other exception is wrapped in a plain Exception that keeps only its
                // message. This includes a cancellation and the NotImplementedException above, so
                // callers see neither the original type nor its stack trace.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Only Both loads Outlook items in bulk. Under Duplicates the item is added later by
        /// PerformOlItemReload. LocalUpdate expects OlItems to be filled beforehand, because
        /// PerformRecordReload reads its first element. A NullReferenceException is replaced by an
        /// exception carrying the table name, and any other exception passes through unchanged.
        /// </summary>
        public override async Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            try
            {
                switch (SynchronizationType)
                {
                    case SyncingType.Both:
                        await AddOlItems(fieldMappingsPair, token);
                        break;
                    case SyncingType.LocalUpdate:
                    case SyncingType.Duplicates:
                        break;
                    default:
                        throw new NotImplementedException(
                            string.Format(ResourcesDecoder.NotImplemented, SynchronizationType.GetName()));
                }
            }
            catch (NullReferenceException)
            {
                throw new Exception(fieldMappingsPair.Key);
            }
        }

        /// <summary>
        /// Runs after both sides are loaded. LocalUpdate checks the first Outlook row against the
        /// database, and Both looks up Outlook items for records that have no Outlook row. The
        /// default label stands before the Duplicates case, but C# matches labels regardless of
        /// their order, so Duplicates still does nothing.
        /// </summary>
        public override async Task ReloadRecords(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.LocalUpdate:
                    await PerformRecordReload(fieldMappingsPair, token);
                    break;
                case SyncingType.Both:
                    await PerformRecordsReload(fieldMappingsPair, token);
                    break;
                default:
                    throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                        SynchronizationType.GetName()));
                case SyncingType.Duplicates:
                    break;
            }
        }

        /// <summary>
        /// Mirrors ReloadRecords for the Outlook side. Duplicates fetches the Outlook item for the
        /// first record. Both takes each Outlook row that lacks a record and either loads the
        /// record or deletes the Outlook item.
        /// </summary>
        public override async Task ReloadOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.Duplicates:
                    await PerformOlItemReload(fieldMappingsPair, token);
                    break;
                case SyncingType.Both:
                    await PerformOlItemsReload(fieldMappingsPair, token);
                    break;
                default:
                    throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                        SynchronizationType.GetName()));
                case SyncingType.LocalUpdate:
                    break;
            }
        }

        /// <summary>
        /// The tuple always holds the record-side list first and the Outlook-side list second.
        /// LocalUpdate passes OlItems as primaries, while Both and Duplicates pass Records, and
        /// GetResult swaps the lists back so the caller's orientation does not depend on the mode.
        /// </summary>
        public override async Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)>
            CompareObjects(
                Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.LocalUpdate:
                    var regular = await GetSets(OlItems, Records, fieldMappingsPairs, token);
                    return (regular.primary, regular.secondary);
                case SyncingType.Duplicates:
                case SyncingType.Both:
                    var rep = await GetSets(Records, OlItems, fieldMappingsPairs, token);
                    return (rep.primary, rep.secondary);
                default:
                    throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented,
                        SynchronizationType.GetName()));
            }
        }

        /// <summary>
        /// Writes database rows for one table in a single repository call. It returns without
        /// writing when the input is empty or when GetFilteredObjects keeps nothing for the table.
        /// </summary>
        public override async Task SaveRecords(IEnumerable<object[]> records,
            KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token)
        {
            var recordLog = new StringBuilder(4096); // log
            fieldMappingsPair.PrepareTableFieldsLog(recordLog);

            var tableName = fieldMappingsPair.Key;
            if (!records.Any())
            {
                recordLog.Append(" | Record OIDs: ");
                recordLog.AppendLine(ResourcesDecoder.NoRecordsToSave);
                return;
            }

            // ToList runs the filter once, so the Any check and the repository call see the same
            // rows.
            var filteredRecords = GetFilteredObjects(records, tableName).ToList();
            if (!filteredRecords.Any())
            {
                recordLog.Append(" | Record OIDs: ");
                recordLog.AppendLine(ResourcesDecoder.NoRecordsToSave);
                return;
            }

            filteredRecords.PrepareSaveRecordsLog(recordLog); // log

            await _activityRepository.ExecuteAsync(filteredRecords, fieldMappingsPair, token);
        }

        /// <summary>
        /// Applies the same empty and filtered-out gates as SaveRecords, but for the Outlook side.
        /// The repository receives the whole current OlItems set together with the filtered rows,
        /// the mapping array and the notification view model.
        /// </summary>
        public override async Task SaveOlItems(IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, INotifyIconPresenter viewModel)
        {
            var recordLog = new StringBuilder(4096); // log
            fieldMappingsPair.PrepareOlItemPropsLog(recordLog, OlItemType.Task.GetName());

            var tableName = fieldMappingsPair.Key;
            if (!olItems.Any())
            {
                recordLog.Append(" | Record IDs: ");
                recordLog.Append(ResourcesDecoder.NoOlItemsToSave);
                return;
            }

            var filteredOlItems = GetFilteredObjects(olItems, tableName).ToList();
            if (!filteredOlItems.Any())
            {
                recordLog.Append(" | Record IDs: ");
                recordLog.AppendLine(ResourcesDecoder.NoOlItemsToSave);
                return;
            }

            filteredOlItems.PrepareSaveOlItemsLog(recordLog); // log 

            await _olAppointmentItemRepository.ExecuteAsync(OlItems, filteredOlItems, fieldMappingsPair.Value, viewModel);
        }

        /// <summary>
        /// Saves a linked pair in order. The first record is written to the database first, so the
        /// ID it returns can be stored in the first Outlook row before that row is written. Nothing
        /// at all is saved when olItems is empty, even if records is not. Only the first record is
        /// saved, while every element of olItems is passed on.
        /// </summary>
        public override async Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            INotifyIconPresenter viewModel)
        {
            if (!olItems.Any())
            {
                return; // early exit.
            }

            var olItem = olItems.First();

            if (records.Any())
            {
                var record = records.First();
                // The table name goes into the last slot, which is where the matching code reads
                // it.
                olItem[olItem.Length - 1] = fieldMappingsPair.Key; // <c>tableName</c>
                var orgId = await _activityRepository.ExecuteSingleAsync(record, fieldMappingsPair,
                    viewModel.CancellationTokenSource.Token);
                // The returned ID fills the org-ID slot (third from the end), which links the
                // Outlook row to the new record. This assignment must come before the Outlook save
                // below.
                olItem[olItem.Length - 3] = orgId;

                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }
            else
            {
                // Without a record, the Outlook rows are saved exactly as they are.
                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel);
            }
        }

        public override void ResetCounter() => _outlookRepository.Counter = 0;

        /// <summary>
        /// From data - 1.getting data, 2.adding to <c>Record</c> list
        /// </summary>
        protected override async Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token)
        {
            var records = await _activityRepository.QueryAsync(fieldMappingsPair, token);
            // Null or empty results return before the lock is taken, leaving Records unchanged.
            if (records == null || !records.Any()) return;

            // Concat builds a new lazy sequence over the old one, so reading and reassigning
            // Records under _semaphore keeps concurrent calls from overwriting each other's
            // additions. The wait sits outside the try, so a cancelled wait never releases a slot
            // it did not take.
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
        /// From data - 1.getting data, 2.adding to <c>Record</c> list
        /// </summary>
        protected override async Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
            CancellationToken token)
        {
            // A null result, meaning no matching row, leaves Records untouched and skips the lock.
            var record = await _activityRepository.QuerySingleOrDefaultAsync(fieldMappingsKeyValuePair, token);
            if (record == null) return;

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
        /// From data - 1.getting data, 2.adding to <c>OlItems</c> list
        /// </summary>
        protected override async Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            // The Outlook query is restricted to the date window configured on the table, as
            // GetFilter builds it.
            var filter = GetFilter(fieldMappingsPair.Key);
            var olItems = await _olAppointmentItemRepository.QueryAsync(fieldMappingsPair, filter, token);
            if (olItems == null || !olItems.Any()) return;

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

        protected override async Task PerformRecordsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            // [1] take [Record]'s elements, not existing in [OlItem]:
            var relevantRecords =
                Records.Where(x => Equals(x[x.Length - 1], fieldMappingsPair.Key));

            // relevantRecords is a lazy Where, so it is evaluated here by Any and again by
            // FindMissingElements. When no rows of this table exist, the Outlook search is
            // skipped.
            if (!relevantRecords.Any()) return; // early exit.

            // Records with no Outlook row are looked up in the Outlook target folder. Any
            // appointments found come back as new Outlook rows carrying the record's org ID and
            // table name.
            var missingOlItems = relevantRecords.FindMissingElements(OlItems, 3, 1);
            var (newOlItems, removedRecords) = await ProcessMissingRecords(missingOlItems, fieldMappingsPair, token);

            // [3] refresh [OlItems]:
            if (!newOlItems.IsEmpty)
            {
                OlItems = OlItems.Concat(newOlItems);
            }

            // [4] refresh [Records]:
            if (!removedRecords.IsEmpty)
            {
                // Except uses PartialObjectArrayComparer with the same (3, 1) arguments that were
                // passed to FindMissingElements. Because Except returns distinct elements, rows
                // that compare equal under that comparer also collapse to one.
                Records =
                    Records.Except(removedRecords,
                        new PartialObjectArrayComparer(3, 1));
            }
        }

        /// <summary>
        /// Checks the first Outlook row against the database. If a record with its org ID exists in
        /// the table named in its last slot, AddRecordAsync loads a record using this call's field
        /// mappings. Otherwise the Outlook item is deleted and dropped from OlItems. First throws
        /// when OlItems is empty.
        /// </summary>
        protected override async Task PerformRecordReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            var recentlyAddedOlItem = OlItems.First();
            var orgId = recentlyAddedOlItem[recentlyAddedOlItem.Length - 3];
            var activityKey = recentlyAddedOlItem[recentlyAddedOlItem.Length - 1];
            // Either key slot being null ends the reload without touching either set.
            if (orgId == null || activityKey == null) return;

            var table = BraraVioRepository.GetTable(activityKey.ToString());
            var wasFound = await BraraVioRepository.Find(table, orgId, token, "ID");
            // A null result from Find counts as not found, so it also leads to the deletion
            // branch.
            if (wasFound.HasValue && wasFound.Value)
            {
                await AddRecordAsync(fieldMappingsPair, token);
            }
            else
            {
                var wasRemoved = await _olAppointmentItemRepository.ExecuteSingleDelete(recentlyAddedOlItem, token);
                // OlItems shrinks only after the repository reports a successful delete, so a
                // failed delete keeps the row in memory.
                if (wasRemoved)
                    OlItems = OlItems.Except(new List<object[]> {recentlyAddedOlItem},
                        new PartialObjectArrayComparer(3, 1));
            }
        }

        /// <summary>
        /// Resolves Outlook rows of this table that have no matching record. ProcessMissingOlItems
        /// loads the record when its org ID still exists in the database, and otherwise deletes the
        /// appointment from the store. Records and OlItems are then updated with the outcome.
        /// </summary>
        protected override async Task PerformOlItemsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            // [1] take OlItem's elements, not existing in Record:
            var relevantOlItems =
                OlItems.Where(x => Equals(x[x.Length - 1], fieldMappingsPair.Key));

            if (!relevantOlItems.Any()) return;

            // The store ID is read once and shared by every task, each of which needs it to fetch
            // an appointment before deleting it.
            var storeId = _outlookRepository.OlFolderData.AppointmentsTarget.StoreID;

            // The dictionary holds only this table. relevantOlItems were filtered on the same key,
            // so every lookup in ProcessMissingOlItems finds it.
            var tablesDict =
                new Dictionary<string, Table>
                {
                    {fieldMappingsPair.Key, BraraVioRepository.GetTable(fieldMappingsPair.Key)}
                };
            var missingRecords = relevantOlItems.FindMissingElements(Records, 3, 1);
            var (newRecords, removedOlItems) =
                await ProcessMissingOlItems(missingRecords, fieldMappingsPair, tablesDict, storeId, token);
            if (!newRecords.IsEmpty)
            {
                Records = Records.Concat(newRecords);
            }

            if (!removedOlItems.IsEmpty)
            {
                // As in PerformRecordsReload, Except removes rows by comparer equality rather than
                // by reference and yields distinct rows.
                OlItems =
                    OlItems.Except(removedOlItems, new PartialObjectArrayComparer(3, 1));
            }
        }

        /// <summary>
        /// Fetches the Outlook item for the first record and appends it to OlItems. A null result
        /// leaves OlItems unchanged, and First throws when Records is empty.
        /// </summary>
        protected override async Task PerformOlItemReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            var recentlyAddedRecord = Records.First();
            var olItem = await _olAppointmentItemRepository.QuerySingleAsync(fieldMappingsPair, recentlyAddedRecord,
                token);
            if (olItem == null) return;

            OlItems = OlItems.Append(olItem);
        }

        #region privates

        /// <summary>
        /// Builds a date-window filter from the two day counts stored in the table's properties and
        /// the current UTC time. An appointment matches only if it starts on or after the first
        /// bound and ends on or before the second, so one that crosses either bound is not loaded.
        /// </summary>
        private string GetFilter(string tableName)
        {
            var (prior, posterior) = BraraVioRepository.GetTable(tableName).Properties.FetchDaysFromProperties();
            var range = DateTime.UtcNow.GetDateRangeToString(prior, posterior);
            return $"[Start] >= '{range[0]}' AND [End] <= '{range[1]}'";
        }

        /// <summary>
        /// Starts one task per Outlook row, with at most ten started and unfinished at once. Each
        /// task's body also runs under the one-slot _semaphore, so the database and Outlook calls
        /// happen one at a time. Results are collected in concurrent bags because the tasks run on
        /// thread-pool threads.
        /// </summary>
        private async Task<(ConcurrentBag<object[]> newRecords, ConcurrentBag<object[]> removed)>
            ProcessMissingOlItems(IEnumerable<object[]> missingOlItems,
                KeyValuePair<string, string[,]> fieldMappingsPair, Dictionary<string, Table> tablesDict,
                string storeId, CancellationToken token)
        {
            var newRecords = new ConcurrentBag<object[]>();
            var removedOlItems = new ConcurrentBag<object[]>();

            const int maxParallelTasks = 10;
            var semaphore = new SemaphoreSlim(maxParallelTasks);
            var processes = new List<Task>();

            foreach (var olItem in missingOlItems)
            {
                await semaphore.WaitAsync(token); // Ожидание слота в семафоре

                processes.Add(Task.Run(async () =>
                {
                    try
                    {
                        token.ThrowIfCancellationRequested(); // Проверка на отмену задачи
                        // The org ID and table name are read from the same trailing slots used for
                        // matching in GetSets.
                        var orgId = olItem[olItem.Length - 3];
                        var tableName = olItem[olItem.Length - 1].ToString();

                        tablesDict.TryGetValue(tableName, out var table);

                        // The wait sits outside the inner try, so a cancelled wait releases only
                        // the outer slot in the finally below.
                        await _semaphore.WaitAsync(token);
                        try
                        {
                        var wasFound = await BraraVioRepository.Find(table, orgId, token, "ID");
                        // A null from Find is treated like false and sends the row to the delete
                        // branch.
                        if (wasFound.HasValue && wasFound.Value)
                        {
                            // This sets a shared repository property, so it is done under the
                            // lock. It must be set before QuerySingleOrDefaultAsync, which reads it.
                            BraraVioRepository.Table = table;
                            var record = await _activityRepository.QuerySingleOrDefaultAsync(fieldMappingsPair, token);
                            if (record != null)
                            {
                                newRecords.Add(record);
                            }
                        }
                        else
                        {
                            // A delete is attempted only when the stored appointment can be
                            // fetched. An item that cannot be found keeps its row in OlItems.
                            var storedItem = await _outlookRepository.Get<AppointmentItem>(olItem, storeId, token);
                            var wasRemoved = storedItem != null &&
                                             await _outlookRepository.Delete<AppointmentItem>(storedItem, token);
                            if (wasRemoved)
                            {
                                // Only confirmed deletions are reported, so OlItems keeps rows
                                // whose delete failed.
                                removedOlItems.Add(olItem);
                            }
                        }
                        }
                        finally
                        {
                            _semaphore.Release();
                        }
                    }
                    finally
                    {
                        semaphore.Release(); // Освобождение слота в семафоре
                    }
                }, token));
            }

            // If any task faults or is cancelled, awaiting WhenAll throws, and no partial results
            // are returned.
            await Task.WhenAll(processes); // Ожидание завершения всех задач

            return (newRecords, removedOlItems);
        }

        /// <summary>
        /// For each record without an Outlook row, searches the target folder for a matching
        /// appointment and maps it into a row carrying the record's org ID and table name. These
        /// tasks do not take _semaphore, so up to ten searches run concurrently.
        /// </summary>
        private async Task<(ConcurrentBag<object[]> newOlItems, ConcurrentBag<object[]> removedRecords)>
            ProcessMissingRecords(
                IEnumerable<object[]> missingRecords, KeyValuePair<string, string[,]> fieldMappingsPair,
                CancellationToken token)
        {
            var newOlItems = new ConcurrentBag<object[]>();
            var removedRecords = new ConcurrentBag<object[]>();

            const int maxParallelTasks = 10;
            var semaphore = new SemaphoreSlim(maxParallelTasks);
            var processes = new List<Task>();

            // The target folder is read once before the loop and shared by every task.
            var targetFolder = _outlookRepository.OlFolderData.AppointmentsTarget;

            foreach (var record in missingRecords)
            {
                await semaphore.WaitAsync(token); // Ожидание слота в семафоре

                processes.Add(Task.Run(async () =>
                {
                    try
                    {
                        token.ThrowIfCancellationRequested(); // Проверка на отмену задачи
                        var orgId = record[record.Length - 3];
                        var tableName = record[record.Length - 1].ToString();

                        var orderItem =
                            await _outlookRepository.Find<AppointmentItem>(targetFolder, record, token);
                        if (orderItem != null)
                        {
                            // A null mapping result is skipped, so that record stays without an
                            // Outlook row.
                            var rowDataList = (await orderItem.MapItemToArray(fieldMappingsPair.Value, orgId,
                                tableName, token))?.ToArray();
                            if (rowDataList != null)
                            {
                                newOlItems.Add(rowDataList);
                            }
                        }
                    }
                    finally
                    {
                        semaphore.Release(); // Освобождение слота в семафоре
                    }
                }, token));
            }

            await Task.WhenAll(processes); // Ожидание завершения всех задач

            return (newOlItems, removedRecords);
        }

        /// <summary>
        /// Walks each primary row and finds its partner among the secondaries by org ID and table
        /// name, using a linear search per row. Unmatched rows become new entries for the other
        /// side, and matched rows that the comparer finds equal are skipped. Pairs that differ are
        /// resolved by ApplySyncLogic. A cancellation stops the walk and returns the lists built so
        /// far instead of throwing.
        /// </summary>
        private async Task<(
            List<object[]> primary, List<object[]> secondary)>
            GetSets(
                IEnumerable<object[]> primaries, IEnumerable<object[]> secondaries,
                Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token) =>
            await Task.Run(() =>
            {
                var secondaryList = new List<object[]>();
                var primaryList = new List<object[]>();
                var targetFolder = _outlookRepository.OlFolderData.AppointmentsTarget;

                // No primaries, or no appointments target folder, yields two empty lists.
                if (!primaries.Any() || targetFolder == null)
                {
                    return (primaryList, secondaryList);
                }

                var defaultExcludeName = QueryType.AppointmentsCompare.GetName();
                foreach (var primary in primaries)
                {
                    if (token.IsCancellationRequested) break;

                    // The null-conditional lets a null secondaries set count as no match, so every
                    // primary is then treated as new.
                    var secondary = secondaries?.FirstOrDefault(x =>
                        object.Equals(x[x.Length - 3], primary[primary.Length - 3]) &&
                        object.Equals(x[x.Length - 1], primary[primary.Length - 1]));

                    // 1. in primaries but not in secondaries, so new for secondaries.
                    if (secondary == null)
                    {
                        AddItem(secondaryList, primary, true); // new for secondaries.

                        if (Equals(SynchronizationType, SyncingType.LocalUpdate))
                        {
                            AddItem(primaryList, primary, false); // aggregate in order to have fast look.
                        }

                        continue;
                    }

                    // 2. present in both sets: pick the mappings of the item's table for the comparison.
                    var tableName = primary[primary.Length - 1]?.ToString();
                    // Indexing throws KeyNotFoundException when the row's table has no mapping
                    // entry. Only a null table name falls back to the first mapping, and with an
                    // empty dictionary that fallback is null.
                    var key = tableName != null
                        ? fieldMappingsPairs[tableName]
                        : fieldMappingsPairs.FirstOrDefault().Value;
                    var fieldMappingsTemp = key
                        .Exclude(defaultExcludeName, 1, 0);

                    // The shared comparer's Arguments are replaced for each pair, ahead of the
                    // comparison in ShouldSkipItem.
                    _comparer.Arguments = new Dictionary<string, object>
                    {
                        {"fieldMappings", fieldMappingsTemp}
                    };

                    // 3. IEqualityComparer
                    if (ShouldSkipItem(primary, secondary))
                    {
                        continue;
                    }

                    //4. If the items are different, apply sync logic to compare and update both sets based on the last modified date:
                    ApplySyncLogic(primary, secondary, fieldMappingsTemp, secondaryList, primaryList);
                }

                return GetResult(secondaryList, primaryList);
            });

        /// <summary>
        /// Orders the pair so the comparer always receives the Outlook row first and the database
        /// row second. In LocalUpdate the primaries are Outlook rows, and in Both and Duplicates
        /// they are records. Returns true when the two compare equal, meaning no write is needed.
        /// </summary>
        private bool ShouldSkipItem(object[] primary, object[] secondary)
        {
            object[] working;
            object[] master;
            switch (SynchronizationType)
            {
                case SyncingType.LocalUpdate:
                    working = secondary;
                    master = primary;
                    break;
                case SyncingType.Duplicates or SyncingType.Both:
                    working = primary;
                    master = secondary;
                    break;
                default:
                    throw new NotImplementedException(nameof(SynchronizationType));
            }

            return _comparer.Equals(master, working);
        }

        /// <summary>
        /// Chooses the winning side by the modification date in the fourth slot from the end,
        /// comparing the ConvertToSeconds values; a slot that is not a DateTime throws
        /// ArgumentException. In both orientations a tie goes to the database record. For example,
        /// under Both, a record and an Outlook item both stamped 10:15:30 take the first branch and
        /// the record is queued toward Outlook. Under LocalUpdate the same tie takes the else
        /// branch, with the record as the source.
        /// </summary>
        private void ApplySyncLogic(object[] primary, object[] secondary, string[,] fieldMappingsTemp,
            List<object[]> secondaryList, List<object[]> primaryList)
        {
            var primaryModifiedOn = primary[primary.Length - 4];
            var seconds1 = primaryModifiedOn switch
            {
                DateTime dt => dt.ConvertToSeconds(),
                _ => throw new ArgumentException(nameof(primaryModifiedOn))
            };

            var secondaryModifiedOn = secondary?[secondary.Length - 4];
            var seconds2 = secondaryModifiedOn switch
            {
                DateTime dt => dt.ConvertToSeconds(),
                _ => throw new ArgumentException(nameof(secondaryModifiedOn))
            };

            switch (SynchronizationType)
            {
                case SyncingType.LocalUpdate:
                    // An Outlook row (primary) newer than its record is merged with it by
                    // AlignOlItem. The result c is queued on the record side through AddItem and
                    // also kept in the Outlook-side list.
                    if (seconds1 > seconds2)
                    {
                        AlignOlItem(fieldMappingsTemp, primary, secondary, out var c);
                        AddItem(secondaryList, primary, c);
                        primaryList.Add(c); // aggregate in order to have fast look.
                    }
                    else if (seconds1 <= seconds2)
                    {
                        AddItem(primaryList, secondary, primary);
                    }

                    break;
                case SyncingType.Duplicates or SyncingType.Both:
                    if (seconds1 >= seconds2) // if the dates are the same, data in primaries is preferred.
                    {
                        AddItem(secondaryList, primary, secondary);
                    }
                    else if (seconds1 < seconds2)
                    {
                        // Here the Outlook row (secondary) is newer, for example 10:15:45 against
                        // a record at 10:15:30. The aligned row c is queued for the record side in
                        // primaryList and also added to the Outlook-side secondaryList.
                        AlignOlItem(fieldMappingsTemp, secondary, primary, out var c);
                        AddItem(primaryList, c, primary);
                        secondaryList.Add(c); // aggregate in order to have fast look.
                    }

                    break;
            }
        }

        /// <summary>
        /// For LocalUpdate this swaps the lists back, so the first element is the record-side list
        /// and the second the Outlook-side list in every supported mode.
        /// </summary>
        private (List<object[]> primary, List<object[]> secondary) GetResult(List<object[]> secondaryList,
            List<object[]> primaryList)
        {
            return SynchronizationType switch
            {
                SyncingType.LocalUpdate => (secondaryList, primaryList),
                SyncingType.Duplicates or SyncingType.Both => (primaryList, secondaryList),
                _ => throw new NotImplementedException(nameof(SynchronizationType))
            };
        }

        #endregion
    }
}
