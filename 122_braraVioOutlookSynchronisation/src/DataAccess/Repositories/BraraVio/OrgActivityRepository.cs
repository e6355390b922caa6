/*
 * Reads and saves activity rows through IBraraVioRepository, serialising table access with a
 * one-slot SemaphoreSlim. Reads build an OrgRead on the inherited Table, fill its field list from
 * the mapping, attach a parser filter and let a resolved IOrgTransformArray turn the raw values
 * into object[] rows. QueryAsync filters by a table property plus a date window;
 * QuerySingleOrDefaultAsync re-reads the row the table cursor is on by its ID. Saves look up each
 * record by the value third from its end and either update or create it. The semaphore is not
 * reentrant, so helpers that run while it is held, such as SaveRecord, must not take it again.
 */
using Castle.Windsor;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Interops;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal class OrgActivityRepository : OrgBaseRepository, IOrgActivityRepository
    {
        private readonly IBraraVioRepository _braraVioRepository;
        /// <summary>
        /// Initial and maximum count 1: at most one guarded operation touches the table at a time.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OrgActivityRepository(IBraraVioRepository braraVioRepository, IWindsorContainer container, IComObjectManager comObjectManager) : base(container, comObjectManager)
        {
            _braraVioRepository = braraVioRepository;
            _semaphore = new SemaphoreSlim(1, 1);
        }

        async Task<IEnumerable<object[]>> IOrgActivityRepository.QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            return await GetRecordsAsync(fieldMappingsPair, isStartedSyncOnOutlook, token);
        }
        /// <summary>
        /// The ID is captured under the semaphore, which is released before GetRecordAsync takes it
        /// again; holding it across that call would wait forever. The mapping key must equal
        /// Table.Name, otherwise an empty array comes back.
        /// </summary>
        async Task<object[]> IOrgActivityRepository.QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            var key = Table.Name;
            string value;
            await _semaphore.WaitAsync();
            try
            {
                value = GetFieldValue(Table, "ID")?.ToString();
            }
            finally
            {
                _semaphore.Release();
            }

            var idPair = new KeyValuePair<string, string>(key, value);

            return await GetRecordAsync(fieldMappingsPair, idPair, isStartedSyncOnOutlook, token);
        }
        async Task<int> IOrgActivityRepository.ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            return await SaveRecords(records, fieldMappingsPair, token);
        }
        async Task<string> IOrgActivityRepository.ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            // Guarded by the semaphore, like ExecuteAsync, so it cannot run alongside a guarded
            // read or write.
            await _semaphore.WaitAsync();
            try
            {
                // Saves into the inherited Table rather than the table named by the mapping key,
                // and returns the ID as text, or null when no ID comes back.
                return (await SaveRecord(Table, record, fieldMappingsPair.Value, token))?.ToString();
            }
            finally
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Reads all activities in the configured window; the semaphore is held from setup through
        /// the read and released in finally.
        /// </summary>
        private async Task<IEnumerable<object[]>> GetRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();

                var orgReadRecords = GetOrgRead(Table, fieldMappingsPair.Key);

                orgReadRecords.Fields = _braraVioRepository.GetFields(orgReadRecords.Table, fieldMappingsPair.Value, isStartedSyncOnOutlook);

                var properties = orgReadRecords.Table.Properties;

                // The property supplies the base filter; if it cannot be read the call fails with
                // an ArgumentException whose German message names the property and the table.
                if (!OrgProperties.TryReadProperty(properties, "OSOLS_AppointmentsSyncPrq", out string filter))
                {
                    var message = string.Format("Die Eigenschaften besitzen falsche Werte.\nÜberprüfen Sie bitte die Eigenschaften: {0} in der Tabelle \"{1}\"",
                                                                "OSOLS_AppointmentsSyncPrq",
                                                                Table.Name);
                    throw new ArgumentException(message);
                }

                // The window comes from the table's past and future day properties, relative to
                // the current UTC date.
                var (pastDays, futureDays) = OrgProperties.FetchDaysFromProperties(properties);
                var range = DateTime.UtcNow.GetDateRange(pastDays, futureDays);
                // Keeps activities whose Datum is after range[0] and whose end, DatumBis or Datum
                // when DatumBis is zero, is before range[1]; the parser reads both bounds as
                // dd.MM.yyyy.
                var appointing = string.Format(@" AND Aktivitaeten->Datum>StringToDate(""{0}"",""dd.MM.yyyy"") AND Iif(DateToDouble(Aktivitaeten->DatumBis)=0,Aktivitaeten->Datum,Aktivitaeten->DatumBis)<StringToDate(""{1}"",""dd.MM.yyyy"")", range[0], range[1]);
                filter += appointing;
                orgReadRecords.Filter = GetParserRequest(filter);

                // The transform receives the prepared read and converts the raw value array into
                // rows.
                var transformToObjects = _container.Resolve<IOrgTransformArray<IEnumerable<object[]>>>();

                transformToObjects.OrgRead = orgReadRecords;

                return await _braraVioRepository.Read(transformToObjects, token);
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
        /// Reads the single row whose ID matches idPair, held under the semaphore like
        /// GetRecordsAsync.
        /// </summary>
        private async Task<object[]> GetRecordAsync(KeyValuePair<string, string[,]> fieldMappingsPair, KeyValuePair<string, string>? idPair, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();

                // Mismatched keys return an empty array, which differs from the null returned when
                // no row matches.
                if (!string.Equals(fieldMappingsPair.Key, idPair?.Key))
                    return Array.Empty<object>();

                var idKeys = new List<string>
                {
                    idPair?.Value
                };

                // args is [table key, "ID", id value], for example ["Aktivitaeten", "ID", "42"],
                // used both to open the read and to build the ID filter.
                var args = new[] { fieldMappingsPair.Key, "ID" }.Concat(idKeys).ToArray();

                var orgReadRecord = GetOrgRead(Table, args);

                orgReadRecord.Fields = _braraVioRepository.GetFields(orgReadRecord.Table, fieldMappingsPair.Value, isStartedSyncOnOutlook);

                var expression = orgReadRecord.Table.Name.GetIDFilter("", args);

                // An empty filter expression is rejected with ArgumentNullException before any
                // read runs.
                if (string.IsNullOrEmpty(expression))
                    throw new ArgumentNullException(nameof(expression));

                orgReadRecord.Filter = GetParserRequest(expression);

                var transformToObjects = _container.Resolve<IOrgTransformArray<IEnumerable<object[]>>>();

                transformToObjects.OrgRead = orgReadRecord;

                return (await _braraVioRepository.Read(transformToObjects, token))?.FirstOrDefault();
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
        /// Saves records one after another into the table named by the mapping key while holding
        /// the semaphore, and returns how many were passed in; a failure stops the loop with the
        /// earlier records already saved.
        /// </summary>
        private async Task<int> SaveRecords(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            try
            {
                await _semaphore.WaitAsync();

                var table = GetTable(fieldMappingsPair.Key);

                foreach (var record in records)
                {
                    await SaveRecord(table, record, fieldMappingsPair.Value, token);
                }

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
        /// Upserts one record: the value third from the end is taken as its ID and searched under
        /// the ID index. A hit leaves the cursor on that row so Update writes there; a miss,
        /// including a null key, leads to Create. The record needs at least three entries, and
        /// callers must already hold the semaphore.
        /// </summary>
        private async Task<object> SaveRecord(Interop.DbServer.Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                var isExists = await _braraVioRepository.Find(table, record[record.Length - 3], token, "ID");

                if (isExists.HasValue && isExists.Value)
                {
                    // Update
                    return await _braraVioRepository.Update(table, record, fieldMappings, token);
                }

                // Create
                return await _braraVioRepository.Create(table, record, fieldMappings, token);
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
        }
    }
}
