/*
 * Base for synchronisable selections that hold two row sets, Records and OlItems. Each row is an
 * object array whose last slot carries a table name and whose second-to-last slot is the one
 * AddItem nulls or copies across. Derived classes supply the retrieve, reload, compare and save
 * steps. The ISyncable entry points do no work themselves but hand this object to a download,
 * reload, comparison or save service, which drives those steps. Shared helpers copy rows, align an
 * Outlook row with a record by the field mapping table, and cut strings to a mapped length.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal abstract class BaseOlItem : ISyncable, IOlItem
    {
        public IEnumerable<object[]> Records { get; set; }
        public IEnumerable<object[]> OlItems { get; set; }
        public virtual SyncingType SynchronizationType { get; set; }
        public string DataType { get; set; }
        protected readonly IBraraVioRepository BraraVioRepository;
        protected BaseOlItem(IBraraVioRepository braraVioRepository)
        {
            BraraVioRepository = braraVioRepository;
            // Both lists start empty, so a derived class that never retrieves anything still
            // exposes non-null sets.
            Records = new List<object[]>();
            OlItems = new List<object[]>();
        }

        /// <summary>
        /// Each field mapping pairs a key with a two-dimensional table in which every row is one
        /// field; the helpers below read column 1 as the query type, column 3 as the field type and
        /// column 4 as the maximum length.
        /// </summary>
        protected abstract Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            System.Threading.CancellationToken token);

        protected abstract Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
            System.Threading.CancellationToken token);

        protected abstract Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        protected abstract Task PerformRecordsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        protected abstract Task PerformRecordReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        protected abstract Task PerformOlItemsReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        protected abstract Task PerformOlItemReload(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        public abstract Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            System.Threading.CancellationToken token);
        public abstract Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);
        public abstract Task ReloadRecords(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);
        public abstract Task ReloadOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            System.Threading.CancellationToken token);

        public abstract Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> CompareObjects(
            Dictionary<string, string[,]> fieldMappingsPairs,
            System.Threading.CancellationToken token);
        public abstract Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, System.Threading.CancellationToken token);
        public abstract Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, INotifyIconPresenter viewModel);
        public abstract Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel);

        public abstract void ResetCounter();
        /// <summary>
        /// Stores a copy rather than the caller's array, so replacing slots in the stored row
        /// leaves the source row alone. With shouldNullifyId the second-to-last slot is set to
        /// null, e.g. [a, 7, "Tasks"] becomes [a, null, "Tasks"].
        /// </summary>
        protected virtual void AddItem(List<object[]> list, object[] set, bool shouldNullifyId = false)
        {
            var copy = new object[set.Length];
            set.CopyTo(copy, 0);
            if (shouldNullifyId)
            {
                copy[copy.Length - 2] = null;
            }
            list.Add(copy);
        }

        /// <summary>
        /// Needs at least two sets: it copies the first and takes only the second-to-last slot from
        /// the second, e.g. [a, 1, t] with [b, 9, t] gives [a, 9, t]; any further sets are ignored.
        /// </summary>
        protected virtual void AddItem(List<object[]> list, params object[][] sets)
        {
            var copy = new object[sets[0].Length];
            sets[0].CopyTo(copy, 0);
            copy[copy.Length - 2] = sets[1][sets[1].Length - 2];
            list.Add(copy);
        }

        /// <summary>
        /// Starts from a copy of olItem and walks the mapping rows, whose row index is also the
        /// slot index in both arrays, so both arrays need at least as many slots as there are rows.
        /// A row whose column 1 does not parse keeps the Outlook value, as does Used; Field takes
        /// the record's value; Default keeps the Outlook value cut to the mapped length. Any other
        /// parsed value throws ArgumentOutOfRangeException.
        /// </summary>
        protected virtual void AlignOlItem(string[,] fieldMappings, object[] olItem, object[] record, out object[] newOlItem)
        {
            newOlItem = new object[olItem.Length];
            olItem.CopyTo(newOlItem, 0);
            for (int i = fieldMappings.GetLength(0), usedIndex = 0; usedIndex < i; usedIndex++)
            {
                if (Enum.TryParse(fieldMappings[usedIndex, 1], out QueryType queryType)) //OrgQueryType
                {
                    switch (queryType)
                    {
                        case QueryType.Used:
                            break;
                        case QueryType.Field:
                            newOlItem[usedIndex] = record[usedIndex];
                            break;
                        case QueryType.Default:
                            newOlItem[usedIndex] = ResetValueByStrLength(fieldMappings, olItem[usedIndex], usedIndex);
                            break;
                        default: throw new ArgumentOutOfRangeException(nameof(queryType));
                    }
                }
            }
        }

        /// <summary>
        /// Null and empty values come back unchanged. Only string fields are cut: column 4 must
        /// parse as an integer or an ArgumentException is thrown, and a length of 0 or less means
        /// no limit. With length 5, "Hello World" becomes "Hello"; other field types return the
        /// value untouched.
        /// </summary>
        protected virtual object ResetValueByStrLength(string[,] fieldMappings, object item, int i)
        {
            if (item == null || Equals(item, string.Empty)) return item;

            Enum.TryParse(fieldMappings[i, 3], out OrgDbFieldTypesEnum fieldType); //FieldType

            switch (fieldType)
            {
                case OrgDbFieldTypesEnum.orgDbFldString:
                    if (!int.TryParse(fieldMappings[i, 4], out int length)) //FieldLength
                    {
                        throw new ArgumentException($"[BaseOlItem]: Die Länge ist 'null'!");
                    }

                    string s = item?.ToString();
                    if (length > 0)
                    {
                        if (s?.Length > length)
                        {
                            s = s.Substring(0, length);
                        }
                    }
                    return s;
                default:
                    return item;
            }
        }

        #region Filterung für Aufzählungstbelle

        /// <summary>
        /// Lazily yields the rows whose last slot, as text, equals tableName ignoring case; a null
        /// last slot matches only a null tableName, and every row needs at least one element.
        /// </summary>
        protected virtual IEnumerable<object[]> GetFilteredObjects(IEnumerable<object[]> objects,
            string tableName)
        {
            foreach (var obj in objects)
            {
                int index = obj.Length;
                if (string.Equals(obj[index - 1]?.ToString(), tableName, StringComparison.OrdinalIgnoreCase))
                    yield return obj;
            }
        }

        #endregion
        /// <summary>
        /// The ISyncable members are explicit and pass this object to the given service, so callers
        /// reach them only through the interface and the service decides which abstract steps run.
        /// </summary>
        async Task ISyncable.Download(ISyncDataDownload<ISyncable> syncDataDownload, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs, string userName)
        {
            await syncDataDownload.ExecuteDownloadAsync(this, viewModel, fieldMappingsPairs, userName);
        }
        async Task ISyncable.Reload(ISyncDataReload<ISyncable> syncDataReload, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs)
        {
            await syncDataReload.ExecuteReloadAsync(this, viewModel, fieldMappingsPairs);
        }
        async Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> ISyncable.Compare(ISyncDataComparison<ISyncable> syncDataComparison, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs)
        {
            return await syncDataComparison.ExecuteComparisonAsync(this, viewModel, fieldMappingsPairs);
        }
        async Task ISyncable.Save(ISyncDataSave<ISyncable> saveService, IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            Dictionary<string, string[,]> fieldMappingsPairs, string userName, INotifyIconPresenter viewModel)
        {
            await saveService.ExecuteSaveAsync(this, records, olItems, fieldMappingsPairs, userName, viewModel);
        }
    }
}
