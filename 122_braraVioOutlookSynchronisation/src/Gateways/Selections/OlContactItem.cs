using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Enums.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    /// <summary>
    /// Die Klasse, die sowohl ein Kontakt in Outlook bzw. ein Datensatz auf DatenForm vorstellt.
    /// </summary>
    internal class OlContactItem : BaseOlItem, IOlContactItem
    {
        private readonly IOrgFeatureRepository _featureRepository;
        private readonly IOlContactItemRepository _contactItemRepository;
        private readonly SemaphoreSlim _semaphore;

        /// <summary>
        /// Das Konstruktor der Klasse <see cref="OlContactItem"/>.
        /// </summary>
        public OlContactItem(IOrgFeatureRepository featureRepository,
            IBraraVioRepository braraVioRepository,
            IOlContactItemRepository contactItemRepository) 
            : base(braraVioRepository)
        {
            _featureRepository = featureRepository;
            _contactItemRepository = contactItemRepository;
            // The type name identifies which selection this object handles.
            DataType = "braraVio.Contact";
            // A count of one lets only one loader change Records or OlItems at a time.
            _semaphore = new SemaphoreSlim(1);
        }


        /// <summary>
        /// Die Methode führt die BraraVio Server-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        /// <returns>Der Auftrag und gab aktualisierte Daten zurück.</returns>
        protected override async Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token)
        {
            var records = await _featureRepository.QueryAsync(fieldMappingsPair, userName,
                IsStartedSyncOnOutlook, token);
            if (records == null || !records.Any())
                return;
            await _semaphore.WaitAsync(token);
            try
            {
                // Concat only adds to the lazy sequence, and the semaphore keeps parallel loads
                // from losing each other's additions.
                Records = Records.Concat(records);
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Die Methode führt die Single-Orgdb-Request aus und aktualisiert passende Daten. 
        /// </summary>
        /// <param name="fieldMappingsKeyValuePair">Die Feldmapping der EntityGroup.</param>
        protected override async Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
            CancellationToken token)
        {
            // A single record is loaded only when the mapping belongs to the table the feature
            // repository is currently on.
            if (Equals(_featureRepository.Table.Name, fieldMappingsKeyValuePair.Key))
            {
                var record = await _featureRepository.QuerySingleOrDefaultAsync(
                    fieldMappingsKeyValuePair, IsStartedSyncOnOutlook, token);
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
        }

        /// <summary>
        /// Die Methode führt die BraraVio Outlook-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        protected override async Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, 
            CancellationToken token)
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
        /// Die Methode führt die Single-Outlook-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        protected override async Task AddOlItem(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token)
        {
            var table = _featureRepository.Table;
            // The single contact is looked up by the ID field of the current table row together
            // with the table name.
            object orgId = _featureRepository.GetFieldValue(table, "ID");
            string orgTable = table.Name;
            var olItem = await _contactItemRepository.QuerySingleAsync(fieldMappingsPair, 
                orgId, orgTable, token, false);
            if (olItem == null)
                return;
            List<object[]> olItems = new List<object[]> { olItem };
            // Like the other loaders, this append waits for the semaphore.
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
        /// Die Methode führt die BraraVio Datenbank-Request aus und Bestätige die Zustandigkeit.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public override async Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token)
        {
            switch (SynchronizationType)
            {
                //Update für spezielle Nebenstelle ist nur erlaubt,
                //wenn der BraraVio-Termin die Nebenstelle hat, die gleich ist mit gegebene Datenstellen.
                case SyncingType.None:
                    // OlItems must hold at least one item here; if it is empty, olItem is null and
                    // the next line throws.
                    var olItem = OlItems.FirstOrDefault();
                    var orgId = olItem[olItem.Length - 3];
                    var orgTable = olItem[olItem.Length - 1];
                    // The record is loaded only when the contact carries an id and belongs to the
                    // feature repository's table.
                    if (orgId == null || !Equals(orgTable, _featureRepository.Table.Name))
                        return;
                    var isFind = await _braraVioRepository.Find(_featureRepository.Table, orgId, token, "ID");
                    // A null result from Find counts as not found.
                    if (isFind != null && (bool)isFind)
                        await AddRecordAsync(fieldMappingsPair, token);
                    break;
                //Bulk-Update wird die Daten aktualisieren.
                case SyncingType.Bulk:
                    await AddRecordsAsync(fieldMappingsPair, userName, token);
                    break;
                //Single-Update wird erstmal Termine leeren.
                case SyncingType.Single:
                    await AddRecordAsync(fieldMappingsPair, token);
                    break;
                default:
                    string message = $"Die Operation für diesen Objekt: " +
                        $"{SynchronizationType.GetName()} ist nicht implementiert.";
                    throw new NotImplementedException(message);
            }
        }

        /// <summary>
        /// Die Methode führt die BraraVio Outlook-Request aus und Bestätige die Zustandigkeit.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public override async Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, 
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
                case SyncingType.None:
                    break;
                default:
                    string message = $"Die Operation für diesen Objekt: " +
                        $"{SynchronizationType.GetName()} ist nicht implementiert.";
                    throw new NotImplementedException(message);
            }
        }

        /// <summary>
        /// Die Methode Vergleicht entsprechende Daten für das Update, gibt die gewünschte Daten zurück.
        /// </summary>
        /// <returns>
        /// updatedRecords: Updates Datensätze in der Datenbank.
        /// outdatedOlItems: Zurrückgebliebene Outlook-Termine nach der Update.
        /// </returns>
        public override async Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> CompareObjects(
            Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token)
        {
            // Ignore-time mode is used, so unmatched records are queued for the database as well
            // as for Outlook.
            var data = await GetSets(fieldMappingsPairs, token, true);
            return ((IEnumerable<object[]> records, IEnumerable<object[]> olItems))(data.Records, data.Item2);
        }


        /// <summary>
        /// Die Methode Speicher entsprechende Datensätze in der BraraVio-Datenbank, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="records">Aktualisierte Datensätze in der Datenbank.</param>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public override async Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token)
        {
            string tableName = fieldMappingsPair.Key;
            // Nothing is written when there are no items or none belong to this mapping's table.
            if (!records.Any())
                return;
            var filteredRecords = GetFilteredObjects(records, tableName).ToList();
            if (!filteredRecords.Any())
                return;
            await _featureRepository.ExecuteAsync(filteredRecords, fieldMappingsPair, userName, token);
        }

        /// <summary>
        /// Die Methode Speicher entsprechende Outlook-Termine, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="olItems">Zurrückgebliebene Outlook-Termine nach der Update.</param>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public override async Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, INotifyIconPresenter viewModel)
        {
            string tableName = fieldMappingsPair.Key;
            // Nothing is written when there are no items or none belong to this mapping's table.
            if (!olItems.Any())
                return;
            var filteredOlItems = GetFilteredObjects(olItems, tableName).ToList();
            if (!filteredOlItems.Any())
                return;
            // The full OlItems set goes in next to the filtered items, letting the repository
            // match them against what it already loaded.
            await _contactItemRepository.ExecuteAsync(OlItems, filteredOlItems,
                fieldMappingsPair.Value, viewModel, IsStartedSyncOnOutlook);
        }

        /// <summary>
        /// Die Methode Speicher, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="records">Aktualisierte Datensätze in der Datenbank.</param>
        /// <param name="olItems">Zurrückgebliebene Outlook-Termine nach der Update.</param>
        public override async Task SaveSequentially(IEnumerable<object[]> records,
            IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, INotifyIconPresenter viewModel)
        {
            // Only the first contact and the first record are used; the rest are ignored.
            if (!olItems.Any())
                return;
            var olItem = olItems.First();
            if (records.Any())
            {
                var record = records.First();
                // The database save has to run first: the id it returns is written into the
                // contact before the contact is saved, so the two stay linked.
                olItem[olItem.Length - 1] = fieldMappingsPair.Key;
                string tableId = await _featureRepository.ExecuteSingleAsync(record, fieldMappingsPair, 
                    userName, viewModel.CancellationTokenSource.Token);
                olItem[olItem.Length - 3] = tableId;
                await _contactItemRepository.ExecuteAsync(OlItems, olItems,
                   fieldMappingsPair.Value, viewModel, IsStartedSyncOnOutlook);
            }
            else
            {
                await _contactItemRepository.ExecuteAsync(OlItems, olItems,
               fieldMappingsPair.Value, viewModel, IsStartedSyncOnOutlook);
            }
        }

        /// <summary>
        /// Die Methode setzt den Zähler des Kontakt-Repositorys zurück.
        /// </summary>
        public override void ResetCounter()
        {
            _contactItemRepository.Counter = 0;
        }
    }
}
