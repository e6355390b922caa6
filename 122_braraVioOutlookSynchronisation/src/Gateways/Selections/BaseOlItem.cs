using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.Services.Modules;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Enums.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal abstract class BaseOlItem : ISyncable, IOlItem
    {
        /// <summary>
        /// Das Repository zugriff auf BraraVio API.
        /// </summary>
        protected readonly IBraraVioRepository _braraVioRepository;

        /// <summary>
        /// Das Konstruktor der Klasse <see cref="BaseOlItem"/>.
        /// </summary>
        /// <param name="braraVioRepository">Das Repository zugriff auf BraraVio API.</param>
        protected BaseOlItem(IBraraVioRepository braraVioRepository)
        {
            _braraVioRepository = braraVioRepository;
            Records = new List<object[]>();
            OlItems = new List<object[]>();
        }

        /// <summary>
        /// Gibt eine Liste von Datensätzen.
        /// </summary>
        public virtual IEnumerable<object[]> Records { get; set; }

        /// <summary>
        /// Gibt eine Liste von Outlook-Objekten.
        /// </summary>
        public virtual IEnumerable<object[]> OlItems { get; set; }

        /// <summary>
        /// Gibt den Synchronisation Type.
        /// </summary>
        public virtual SyncingType SynchronizationType { get; set; }

        /// <summary>
        /// Gibt den Wert, ob die Synchronisierungen in Outlook gestartet.
        /// </summary>
        public virtual bool IsStartedSyncOnOutlook { get; set; }

        /// <summary>
        /// Gibt den Datentyp des Objekts.
        /// </summary>
        public string DataType { get; set; }

        /// <summary>
        /// Die Methode führt die Vorlagerung aus, um den geeigneten Satz aus Datensätzen und Termin zu finden.
        /// Dabei kann ergibt die Prozess sowohl Properties UpdatedRecords als auch OutdatedOlItems auf einmal.
        /// </summary>
        /// <param name="fieldMappingsPairs">Die werden bearbeitet,das enthält Daten aus dem Datenbank.</param>
        /// <param name="token">Der Token für die Abbruch der Aufgabe.</param>
        /// <param name="isIgnoreTime">Wird die UTC Zeit ignoriert.</param>
        protected virtual async Task<(List<object[]> Records, List<object[]> olItems)> GetSets(Dictionary<string, string[,]> fieldMappingsPairs,
            CancellationToken token, bool isIgnoreTime = false)
        {
            // The comparison runs on a pool thread; cancellation only stops the loop between
            // records and still returns what was gathered so far.
            return await Task.Run(() =>
            {
                var records = new List<object[]>();
                var olItems = new List<object[]>();
                string contrastQueryName = QueryType.Constant.GetName();
                var newFieldMappings = new Dictionary<string, string[,]>();
                foreach (var fieldMappingsPair in fieldMappingsPairs)
                {
                    // Rows whose type column equals the Constant query name are dropped before
                    // alignment, so AlignOlItem never sees them.
                    string[,] fieldMappings = fieldMappingsPair.Value.Exclude(contrastQueryName, 1, 0);
                    newFieldMappings.Add(fieldMappingsPair.Key, fieldMappings);
                }

                foreach (var record in Records)
                {
                    if (token.IsCancellationRequested)
                        break;

                    // Items are paired by the third-to-last slot (record id) and the last slot
                    // (table name); both arrays must share this tail layout. The first match wins,
                    // so duplicate pairs later in OlItems are never reached.
                    object[] outdatedOlItem = OlItems?
                        .FirstOrDefault(x => (Equals(x[x.Length - 3], record[record.Length - 3])
                        && Equals(x[x.Length - 1], record[record.Length - 1])));

                    // When the sync started in Outlook, only records that already have a contact
                    // counterpart are handled; unmatched records are skipped.
                    if (IsStartedSyncOnOutlook && outdatedOlItem == null)
                        continue;

                    if (!IsStartedSyncOnOutlook && outdatedOlItem == null)
                    {
                        // A record with no counterpart becomes a new contact, so its id slot is
                        // cleared. Only in ignore-time mode is it also queued for the database.
                        AddItem(olItems, record, true);
                        if (isIgnoreTime) AddItem(records, record);
                    }
                    else
                    {
                        // Identical pairs need no work on either side.
                        if (SysArray.Equals(outdatedOlItem, record, isIgnoreTime))
                            continue; //Das enthalte gleiche Objekt, deswegen überspringe

                        // The fourth-to-last slot must hold a DateTime on both sides; anything
                        // else, null included, throws and ends the whole comparison.
                        if (record[record.Length - 4] is DateTime recordModifiedOn)
                        { }
                        else throw new ArgumentException("modifiedOn");

                        // Both times go through the same conversion to seconds so the two sides
                        // are compared on one scale.
                        double oldRecordModeOnTime = recordModifiedOn.ConvertToSeconds();

                        if (outdatedOlItem?[outdatedOlItem.Length - 4] is DateTime lastModificationTime)
                        { }
                        else throw new ArgumentException("lastModificationTime");

                        double outdatedOlItemTimeModeOn = lastModificationTime.ConvertToSeconds();

                        // Equal times count as the record being newer, so the database side wins a
                        // tie. A record changed at 10:00:05 against a contact changed at 10:00:05
                        // goes to olItems, not records.
                        if (oldRecordModeOnTime >= outdatedOlItemTimeModeOn)
                            AddItem(olItems, record, outdatedOlItem);
                        else if (oldRecordModeOnTime < outdatedOlItemTimeModeOn)
                        {
                            //Wir richten den Olitem so, dass die Felder in der Datenbank und in Outlook wieder aufeinander zu passen.
                            var fieldMappings = newFieldMappings[record[record.Length - 1] as string];
                            // The aligned copy goes to both lists: records gets it with the
                            // record's id in the second-to-last slot, and olItems gets it
                            // unchanged.
                            AlignOlItem(fieldMappings, outdatedOlItem, record, out object[] newOlItem);
                            AddItem(records, newOlItem, record);
                            olItems.Add(newOlItem);
                        }

                        if (IsStartedSyncOnOutlook)
                        {
                            // In an Outlook-started sync only a single item is synchronised, so
                            // the loop stops after the first queued contact.
                            if (olItems.Count == 1)
                                break;
                        }
                    }
                }
                return (records, olItems);
            });
        }

        /// <summary>
        /// Die Methode um ein Element in der Liste hinzuzufügen.
        /// </summary>
        /// <param name="list">Das ist die Reihe, der neuen Items.</param>
        /// <param name="set">Sie wird kopiert.</param>
        /// <param name="shouldNullifyId">Wird die Id by bestimmten Fällen auf null gesetzt.</param>
        protected virtual void AddItem(List<object[]> list, object[] set, bool shouldNullifyId = false)
        {
            // The array is copied so the caller's arrays are never changed.
            var arr = new object[set.Length];
            set.CopyTo(arr, 0);
            if (shouldNullifyId)
                arr[arr.Length - 2] = null;
            list.Add(arr);
        }

        protected virtual void AddItem(List<object[]> list, params object[][] sets)
        {
            var arr = new object[sets[0].Length];
            sets[0].CopyTo(arr, 0);
            // The second-to-last slot of the result is always taken from the second set, so the
            // stored item keeps the id of the counterpart it replaces. At least two sets must be
            // passed, or sets[1] throws.
            arr[arr.Length - 2] = sets[1][sets[1].Length - 2]; //Set die data Id nach archivierten Datensatz sehr wichtig.
            list.Add(arr);
        }

        /// <summary>
        /// Die Methode um Anpassung zwischen Datensatz und Outlook-Termin, Outlook-Kontakt ...
        /// also vielmehr die Outlook-Kontakt an Datengattung anzupassen.
        /// </summary>
        /// <param name="fieldMappings">Die Feldzuordnung.</param>
        /// <param name="olItem">Das ist das Outlook-Objekte.</param>
        /// <param name="record">Das ist die Vorlage.</param>
        /// <param name="newOlItem">Das Resultat.</param>
        protected virtual void AlignOlItem(string[,] fieldMappings, object[] olItem, object[] record, out object[] newOlItem)
        {
            // Starts from a copy of the contact, so fields the loop does not touch keep their
            // Outlook values.
            newOlItem = new object[olItem.Length];
            olItem.CopyTo(newOlItem, 0);
            int length = fieldMappings.GetLength(0);
            for (int i = 0; i < length; i++)
            {
                string type = fieldMappings[i, 1];
                // Rows whose type column does not parse as a QueryType are left untouched.
                if (!Enum.TryParse(type, out QueryType queryType))
                {
                    continue;
                }
                switch (queryType)
                {
                    case QueryType.ParserRequest:
                        // Index i is shared by the mapping row, the record and the contact, so all
                        // three must keep the same column order.
                        newOlItem[i] = record[i];
                        break;
                    case QueryType.Constant:
                        break;
                    case QueryType.Default:
                        newOlItem[i] = ResetValueByStrLength(fieldMappings, olItem[i], i);
                        break;
                    default:
                        // A QueryType value that is neither ParserRequest, Constant nor Default
                        // stops the alignment with an exception.
                        throw new ArgumentOutOfRangeException("queryType");
                }
            }
        }

        /// <summary>
        /// Die Methode um Wert bei String zu kappen-
        /// </summary>
        /// <param name="fieldMappings">Die Feldzuordnung.</param>
        /// <param name="item">Der Wert.</param>
        /// <param name="i">Die Index.</param>
        protected virtual object ResetValueByStrLength(string[,] fieldMappings, object item, int i)
        {
            // Null and empty values are returned unchanged, so a missing value never needs a
            // length from the mapping.
            if (item == null || Equals(item, string.Empty))
            {
                return item;
            }
            var strType = fieldMappings[i, 3];
            // If parsing fails, fType keeps the enum's default value and falls into the switch as
            // that value.
            Enum.TryParse(strType, out OrgDbFieldTypesEnum fType);
            switch (fType)
            {
                //Hier setzen wir die neuen Werte für alle Felder im Datensatz,
                //da sich die Grüsse Werte weiter allgemein geändert. 
                //sollte die Felder Grüsse sehr klein geworden. Ansonsten können wir mit diesem Wert also anpassen.
                case OrgDbFieldTypesEnum.dbvarchar:
                    var getDbvarchar = fieldMappings[i, 4];
                    // Column 4 of the mapping holds the field length; if it is not an integer, an
                    // exception is thrown.
                    if (!int.TryParse(getDbvarchar, out int realLength))
                        throw new ArgumentException("[BaseOlItem]: Die Länge ist 'null'!");
                    string strItem = item?.ToString();
                    // A length of 0 means no limit. For example, with a limit of 5, "Mustermann"
                    // becomes "Muste".
                    if (strItem?.Length > realLength && realLength != 0)
                        strItem = strItem.Substring(0, realLength);
                    return strItem;
                //ADO DateTime, Dateiformat.
                case OrgDbFieldTypesEnum.dbdate:
                case OrgDbFieldTypesEnum.dbbool:
                case OrgDbFieldTypesEnum.dbimageinfo:
                default:
                    break;
            }
            return item;
        }

        /// <summary>
        /// Die Methode um die übergebene Daten nach der Tabellename zu filtern.
        /// </summary>
        /// <param name="objects">Die Datensätze.</param>
        /// <param name="tableName">Tabellename.</param>
        /// <returns>Die Sammlung von Objekten,die nach die Tabelle gefiltert.</returns>
        protected virtual IEnumerable<object[]> GetFilteredObjects(IEnumerable<object[]> objects, string tableName)
        {
            foreach (var obj in objects)
            {
                int length = obj.Length;
                // The table name is compared case-insensitively, and items whose last slot is null
                // are skipped.
                if (string.Equals(obj[length - 1]?.ToString(), tableName, StringComparison.OrdinalIgnoreCase))
                {
                    yield return obj;
                }
            }
        }

        #region Komponenten für Dateninformationenabfrage.

        /// <summary>
        /// Die Methode führt die BraraVio Server-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        protected abstract Task AddRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            CancellationToken token);

        /// <summary>
        /// Die Methode führt die Single-Orgdb-Request aus und aktualisiert passende Daten. 
        /// </summary>
        /// <param name="fieldMappingsKeyValuePair">Die Feldmapping der EntityGroup.</param>
        protected abstract Task AddRecordAsync(KeyValuePair<string, string[,]> fieldMappingsKeyValuePair,
            CancellationToken token);

        /// <summary>
        /// Die Methode führt die BraraVio Outlook-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        protected abstract Task AddOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token);

        /// <summary>
        /// Die Methode führt die Single-Outlook-Request aus und aktualisiert passende Daten.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        protected abstract Task AddOlItem(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);

        /// <summary>
        /// Die Methode führt die BraraVio Datenbank-Request aus und Bestätige die Zustandigkeit.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public abstract Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            CancellationToken token);

        /// <summary>
        /// Die Methode führt die BraraVio Outlook-Request aus und Bestätige die Zustandigkeit.
        /// </summary>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public abstract Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair,
            CancellationToken token);

        /// <summary>
        /// Die Methode Vergleicht entsprechende Daten für das Update, gibt die gewünschte Daten zurück.
        /// </summary>
        /// <returns>
        /// updatedRecords: Updates Datensätze in der Datenbank.
        /// outdatedOlItems: Zurrückgebliebene Outlook-Termine nach der Update.
        /// </returns>
        public abstract Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> CompareObjects(
            Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token);

        #endregion

        #region Komponenten für Datenmutation

        /// <summary>
        /// Die Methode Speicher entsprechende Datensätze in der BraraVio-Datenbank, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="records">Aktualisierte Datensätze in der Datenbank.</param>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public abstract Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token);

        /// <summary>
        /// Die Methode Speicher entsprechende Outlook-Termine, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="olItems">Zurrückgebliebene Outlook-Termine nach der Update.</param>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public abstract Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName,
            INotifyIconPresenter viewModel);

        /// <summary>
        /// Die Methode Speicher, ausführt die Update- / Insert-Operation je nach DatenItem.
        /// </summary>
        /// <param name="records">Aktualisierte Datensätze in der Datenbank.</param>
        /// <param name="olItems">Zurrückgebliebene Outlook-Termine nach der Update.</param>
        /// <param name="fieldMappingsPair">Die Feldmapping der EntityGroup.</param>
        public abstract Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, 
             KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel);

        #endregion

        /// <summary>
        /// Resets whatever per-run counter the subclass keeps.
        /// </summary>
        public abstract void ResetCounter();

        async Task ISyncable.Download(ISyncDataDownload<ISyncable> syncDataDownload, INotifyIconPresenter viewModel, 
            Dictionary<string, string[,]> fieldMappingsPairs, string userName)
        {
            // Downloading, comparing and saving are handed to outside services that call back into
            // this object.
            await syncDataDownload.ExecuteDownloadAsync(this, viewModel, fieldMappingsPairs, userName);
        }

        async Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> ISyncable.Compare(ISyncDataComparison<ISyncable> syncDataComparison, INotifyIconPresenter viewModel,
            Dictionary<string, string[,]> fieldMappingsPairs)
        {
            return await syncDataComparison.ExecuteComparisonAsync(this, viewModel, fieldMappingsPairs);
        }

        async Task ISyncable.Save(ISyncDataSave<ISyncable> saveService, IEnumerable<object[]> records, 
            IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsPairs, string userName,
            INotifyIconPresenter viewModel)
        {
            await saveService.ExecuteSaveAsync(this, records, olItems, fieldMappingsPairs, userName, viewModel);
        }
    }
}
