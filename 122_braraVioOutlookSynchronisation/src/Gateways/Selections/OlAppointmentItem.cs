using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using Table = braraVio.Interop.DbServer.Table;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Constants;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Enums.Outlook;
using braraVio.Outlook.Synchronisation.Shared.Enums.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal class OlAppointmentItem :
        BaseOlItem,
        IOlAppointmentItem
    {
        /// <summary>
        /// RepositoryActivity member.
        /// </summary>
        private readonly IOrgActivityRepository _activityRepository;

        /// <summary>
        /// OlAppointmentItemRepository member.
        /// </summary>
        private readonly IOlAppointmentItemRepository _olAppointmentItemRepository;

        /// <summary>
        /// A System.Threading.SemaphoreSlim that represents the semaphore.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        /// <summary>
        /// Initializes a new instance of the <see cref="OlAppointmentItem"/> class.
        /// </summary>
        /// <param name="activityRepository">The activityRepository.</param>
        /// <param name="braraVioRepository">The braraVioRepository.</param>
        /// <param name="olAppointmentItemRepository">The olAppointmentItemRepository.</param>
        public OlAppointmentItem(
            IOrgActivityRepository activityRepository,
            IBraraVioRepository braraVioRepository,
            IOlAppointmentItemRepository olAppointmentItemRepository)
            : base(braraVioRepository)
        {
            _activityRepository = activityRepository;
            _olAppointmentItemRepository = olAppointmentItemRepository;
            // Identifies this gateway's data type to the shared base class.
            DataType = "braraVio.Appointment";
            // An initial count of one makes the semaphore act as a lock around replacing Records
            // and OlItems.
            _semaphore = new SemaphoreSlim(1);
        }

        /// <summary>
        /// Retrieves asynchronously the records.
        /// </summary>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="userName">The user name</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        /// <exception cref="NotImplementedException"></exception>
        public async override Task RetrieveRecords(
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName,
            CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.None:
                    {
                        object[] olItem = OlItems.FirstOrDefault();
                        // Items store the database identifier third from the end and the source
                        // table name last; a pending calendar item is loaded only when both are
                        // set and it belongs to the activity table.
                        object orgId = olItem[olItem.Length - 3];
                        object orgTable = olItem[olItem.Length - 1];
                        if (orgId == null || !Equals(orgTable, _activityRepository.Table.Name)) break;
                        // The record is fetched only if the identifier still exists in the
                        // activity table, so an item whose record was deleted is not pulled back.
                        bool? isFind = await _braraVioRepository.Find(_activityRepository.Table, orgId, token, "ID");
                        if (isFind.HasValue && isFind.Value) await AddRecordAsync(fieldMappingsPair, token);
                        break;
                    }
                case SyncingType.Single:
                    await AddRecordAsync(fieldMappingsPair, token);
                    break;
                case SyncingType.Bulk:
                    await AddRecordsAsync(fieldMappingsPair, userName, token);
                    break;
                default:
                    string message = string.Format(
                        "Die Operation für diesen Objekt: {0} ist nicht implementiert.", SynchronizationType.GetName());
                    // Only None, Single and Bulk are supported; any other mode fails loudly rather
                    // than silently loading nothing.
                    throw new NotImplementedException(message);
            }
        }


        /// <summary>
        /// Retrieves asynchronously the outlook items.
        /// </summary>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        /// <exception cref="NotImplementedException"></exception>
        public async override Task RetrieveOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            switch (SynchronizationType)
            {
                case SyncingType.Single:
                    await AddOlItem(fieldMappingsPair, token);
                    break;
                case SyncingType.Bulk:
                    await AddOlItems(fieldMappingsPair, token);
                    break;
                // The None mode loads no calendar items here; RetrieveRecords uses items that are
                // already loaded.
                case SyncingType.None:
                    break;
                default:
                    string message = string.Format(
                        "Die Operation für diesen Objekt: {0} ist nicht implementiert.", SynchronizationType.GetName());
                    throw new NotImplementedException(message);
            }
        }

        /// <summary>
        /// Determines the sets of objects asynchronously to be synchronized.
        /// </summary>
        /// <param name="fieldMappingsPairs">The fieldMappingsPairs</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns>A <see cref="Task"/> containing a tuple of two List(object[]).</returns>
        public async override Task<(IEnumerable<object[]>, IEnumerable<object[]>)> CompareObjects(
            Dictionary<string, string[,]> fieldMappingsPairs,
            CancellationToken token)
        {
            (List<object[]> records, List<object[]> olItems) = await GetSets(fieldMappingsPairs, token);
            return (records, olItems);
        }

        /// <summary>
        /// Saves asynchronously the records.
        /// </summary>
        /// <param name="records">The records of the database (braraVio).</param>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <param name="userName">The user name.</param>
        /// <returns><see cref="Task"/></returns>
        public async override Task SaveRecords(
            IEnumerable<object[]> records,
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName,
            CancellationToken token)
        {
            string tableName = fieldMappingsPair.Key;

            if (!records.Any()) return;

            // Only objects belonging to this table are saved; when none remain the repository is
            // not called at all.
            ICollection<object[]> filteredRecords = GetFilteredObjects(records, tableName).ToList();

            if (!filteredRecords.Any()) return;

            await _activityRepository.ExecuteAsync(filteredRecords, fieldMappingsPair, token);
        }

        /// <summary>
        /// Saves asynchronously the outlook items.
        /// </summary>
        /// <param name="olItems">The outlook items</param>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="userName">The user name.</param>
        /// <param name="viewModel">The viewModel.</param>
        /// <returns><see cref="Task"/></returns>
        public async override Task SaveOlItems(
            IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName,
            INotifyIconPresenter viewModel)
        {
            string tableName = fieldMappingsPair.Key;

            if (!olItems.Any()) return;

            // OlItems is passed along with the filtered items so the repository can see the full
            // loaded set, not just the items being written.
            ICollection<object[]> filteredOlItems = GetFilteredObjects(olItems, tableName).ToList();

            if (!filteredOlItems.Any()) return;

            await _olAppointmentItemRepository.ExecuteAsync(
                OlItems,
                filteredOlItems,
                fieldMappingsPair.Value,
                viewModel,
                IsStartedSyncOnOutlook);
        }

        /// <summary>
        /// Saves sequentially and asynchronously each record in one transaction.
        /// </summary>
        /// <param name="records">The records of the database (braraVio).</param>
        /// <param name="olItems">The outlook items</param>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="userName">The user name.</param>
        /// <param name="viewModel">The viewModel.</param>
        /// <returns><see cref="Task"/></returns>
        public async override Task SaveSequentially(
            IEnumerable<object[]> records,
            IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName,
            INotifyIconPresenter viewModel)
        {
            // Only the first item and the first record are used; an empty item list means nothing
            // is saved, even when records are present.
            if (!olItems.Any()) return;

            object[] olItem = olItems.First();

            if (records.Any())
            {
                object[] record = records.First();
                // The item is tagged with the table name before the record is saved, and then
                // given the identifier the save returns, so the calendar entry refers to the new
                // or updated record.
                olItem[olItem.Length - 1] = fieldMappingsPair.Key;

                string tableId = await _activityRepository.ExecuteSingleAsync(record, fieldMappingsPair, viewModel.CancellationTokenSource.Token);
                olItem[olItem.Length - 3] = tableId;

                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel, IsStartedSyncOnOutlook);
            }
            else
            {
                await _olAppointmentItemRepository.ExecuteAsync(OlItems, olItems, fieldMappingsPair.Value, viewModel, IsStartedSyncOnOutlook);
            }
        }

        public override void ResetCounter()
        {
            // Resets the calendar repository's counter, for example before a new sync pass.
            _olAppointmentItemRepository.Counter = 0;
        }

        /// <summary>
        /// Fetches the records from the database asynchronously.
        /// </summary>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="userName">The user name</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        protected async override Task AddRecordsAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName,
            CancellationToken token)
        {
            IEnumerable<object[]> records = await _activityRepository.QueryAsync(fieldMappingsPair, IsStartedSyncOnOutlook, token);

            if (records == null || !records.Any()) return;

            // The collections are replaced rather than changed in place, so the semaphore
            // serialises the read-and-replace; without it, concurrent loads could overwrite each
            // other's results.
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
        /// Fetches the record from the database asynchronously.
        /// </summary>
        /// <param name="fieldMappingsKeyValuePair">The fieldMappingsKeyValuePair</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        protected async override Task AddRecordAsync(
            KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
            CancellationToken token)
        {
            // Only mappings for the activity table yield a record; any other key is ignored.
            if (!Equals(_activityRepository.Table.Name, fieldMappingsKeyValuePair.Key)) return;

            object[] record = await _activityRepository.QuerySingleOrDefaultAsync(
                fieldMappingsKeyValuePair,
                IsStartedSyncOnOutlook,
                token);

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
        /// Retrieives asynchronously the outlook items.
        /// </summary>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        protected async override Task AddOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            string filter = GetFilter(fieldMappingsPair.Key);
            IEnumerable<object[]> olItems = await _olAppointmentItemRepository
                .QueryAsync(fieldMappingsPair, filter, token);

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

        /// <summary>
        /// Retrieves asynchronously the outlook item.
        /// </summary>
        /// <param name="fieldMappingsPair">The fieldMappingsPair</param>
        /// <param name = "token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns><see cref="Task"/></returns>
        protected async override Task AddOlItem(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            Table table = _activityRepository.Table;
            object orgId = _activityRepository.GetFieldValue(table, "ID");
            string orgTable = table.Name;
            object[] olItem = await _olAppointmentItemRepository
                .QuerySingleAsync(fieldMappingsPair, orgId, orgTable, token, false);

            if (olItem == null) return;

            List<object[]> olItems = new List<object[]> { olItem };

            // Like the other loaders, this update waits for the semaphore.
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
        /// Gets asynchronously the sets of objects to be synchronized.
        /// </summary>
        /// <param name="fieldMappingsPairs">The fieldMappingsPairs.</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <param name="isIgnoreTime">The ignore time of dates flag.</param>
        /// <returns>A <see cref="Task"/> containing a tuple of two List(object[]).</returns>
        protected async override Task<(List<object[]>, List<object[]>)> GetSets(
            Dictionary<string, string[,]> fieldMappingsPairs,
            CancellationToken token,
            bool isIgnoreTime = false)
        {
            return await Task.Run(async () =>
            {
                List<object[]> records = new List<object[]>();
                List<object[]> olItems = new List<object[]>();

                object[] firstRecord = Records.FirstOrDefault(); 
                Folder targetFolder = _olAppointmentItemRepository.OlFolderData.AppointmentsTarget;

                // With no records or no target appointment folder there is nothing to pair, and
                // two empty lists are returned.
                if (firstRecord == null || targetFolder == null) return (records, olItems);
                
                // Every record carries its source table name in its last slot; that name selects
                // the field mapping used for all records, so all records in one pass are assumed
                // to come from the same table.
                string key = firstRecord[firstRecord.Length - 1] as string;
                string[,] fieldMappings = fieldMappingsPairs[key];
                string constName = QueryType.Constant.GetName();
                // Constant mappings are removed before aligning a calendar item onto a record, so
                // fixed values are never copied back from the calendar.
                string[,] fieldMappingsTemp = fieldMappings.Exclude(constName, 1, 0);

                foreach (object[] record in Records)
                {
                    if (token.IsCancellationRequested)
                    {
                        break;
                    }
                    object[] olItem = await Find(targetFolder, record, fieldMappings, token);

                    // A record with no calendar counterpart is ignored when the sync was started
                    // from the calendar, because only the item that started it matters; otherwise
                    // it becomes a new calendar entry.
                    if (IsStartedSyncOnOutlook && olItem == null)
                    {
                        // skip
                    }
                    else if (!IsStartedSyncOnOutlook && olItem == null)
                    {
                        AddItem(olItems, record);
                        // With isIgnoreTime the new entry is also queued for the database side, so
                        // both sides are written in one pass.
                        if (isIgnoreTime) AddItem(records, record, false);
                    }
                    else
                    {
                        // Unchanged pairs need no write in either direction.
                        if (olItem.Equals(record, isIgnoreTime))
                        {
                            continue;
                        }

                        // A record reaching this point has a matching calendar entry that differs
                        // from it, so both modification times are required; a missing one aborts
                        // the whole comparison with an ArgumentException rather than guessing a
                        // winner.
                        if (!(record[record.Length - 4] is DateTime modifiedOn)) throw new ArgumentException(nameof(modifiedOn));
                        double secModifiedOn = modifiedOn.ConvertToSeconds();

                        if (!(olItem?[olItem.Length - 4] is DateTime lastModificationTime)) throw new ArgumentException(nameof(lastModificationTime));
                        double secOlLastModificationTime = lastModificationTime.ConvertToSeconds();

                        // The database wins ties: equal modification times in seconds send the
                        // record to the calendar side, so a value changed on both sides within the
                        // same second keeps the database version.
                        if (secModifiedOn >= secOlLastModificationTime)
                        {
                            AddItem(olItems, new[] { record, olItem });
                        }
                        else if (secModifiedOn < secOlLastModificationTime)
                        {
                            object[] newOlItem;
                            AlignOlItem(fieldMappingsTemp, olItem, record, out newOlItem);

                            AddItem(records, new[] { newOlItem, record });

                            olItems.Add(newOlItem);
                            newOlItem = null;
                        }
                        // When the sync was started from the calendar only one pair is expected,
                        // so the comparison stops as soon as the first change is queued.
                        if (IsStartedSyncOnOutlook && olItems.Count == 1) return (records, olItems);
                    }
                }

                return (records, olItems);
            });
        }

        /// <summary>
        /// Retrieves asynchronously the <see cref="Outlook"/> appointment item.
        /// </summary>
        /// <param name="targetFolder">The <see cref="Outlook"/> appointmens item folder.</param>
        /// <param name="record">The record to be synchronized.</param>
        /// <param name="token">A cancellation token that can be used by other objects or threads to receive notice of cancellation.</param>
        /// <returns>A <see cref="Task"/> containing a object[].</returns>
        private async Task<object[]> Find(Folder targetFolder, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            return await Task.Run(async () =>
            {
                // Items already loaded are matched first by the stored identifier (third slot from
                // the end) and the table name (last slot), both of which must agree; only on a
                // miss is the calendar folder searched.
                object[] olElementArr = OlItems?
                    .FirstOrDefault(x => object.Equals(x[x.Length - 3], record[record.Length - 3]) && object.Equals(x[x.Length - 1], record[record.Length - 1]));

                if (olElementArr != null) return olElementArr;

                Items items = targetFolder.Items;
                object orgId = record[record.Length - 3];
                object orgTableName = record[record.Length - 1];
                // The folder lookup matches on the orgID field only, not on the table name.
                string filter = string.Format("[{0}] = '{1}'", "orgID", orgId);
                AppointmentItem olElement = items.Find(filter);

                if (olElement != null)
                {
                    olElementArr = (await olElement.MapItemToArray(fieldMappings, orgId, orgTableName, IsStartedSyncOnOutlook, token)).ToArray();

                    // A calendar entry found in the folder is cached in OlItems, so later lookups
                    // for the same identifier avoid another folder search.
                    OlItems = OlItems.Append(olElementArr);
                }
                return olElementArr;

            }, token);
        }

        private string GetFilter(string tableName)
        {
            Table table = _activityRepository.GetTable(tableName);
            Properties properties = table.Properties;
            (int daysBefore, int daysAfter) = properties.FetchDaysFromProperties();
            string[] range = DateTime.UtcNow.GetDateRangeToString(daysBefore, daysAfter);
            return string.Format("[Start] >= '{0}' AND [End] <= '{1}'", range[0], range[1]);
        }
    }
}
