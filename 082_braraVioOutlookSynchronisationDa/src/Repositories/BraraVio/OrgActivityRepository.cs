/*
 * Reads and writes organiser activity records through the shared database repository held by the
 * base class. Reads build a parser filter and attach it to a read description. A transform from
 * the factory carries that description, and the database repository runs it and returns the rows.
 * Writes look each record up by ID and then update it or create it. The instance semaphore
 * serializes the database work, and the helpers that take it never nest; SaveRecord takes no lock
 * itself, so it may only run while its caller holds the semaphore.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// Repository for organiser activity records. Every public read and write path goes
    /// through one semaphore, so only one of them talks to the database server at a time.
    /// </summary>
    internal class OrgActivityRepository : OrgBaseRepository, IOrgActivityRepository
    {
        /// <summary>
        /// Created with count 1 and maximum 1, so there is one holder at a time. Each WaitAsync is
        /// paired with a Release in a finally block, and a Release without a matching wait would
        /// throw SemaphoreFullException.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OrgActivityRepository(IInstanceFactory factory, IBraraVioRepository braraVioRepository) : base(factory, braraVioRepository)
        {
            _semaphore = new SemaphoreSlim(1, 1);
        }

        async Task<IEnumerable<object[]>> IOrgActivityRepository.QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            return await GetRecordsAsync(fieldMappingsPair, token);
        }

        async Task<object[]> IOrgActivityRepository.QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            var table = _braraVioRepository.Table;

            // Takes the ID of the table's current record, so the result depends on where the
            // shared table is positioned when this runs; the read waits for the semaphore, so no
            // guarded call moves it meanwhile.
            string value;
            await _semaphore.WaitAsync(token);
            try
            {
                value = _braraVioRepository.GetFieldValue(table, "ID")?.ToString();
            }
            finally
            {
                _semaphore.Release();
            }

            // The semaphore is released before this point because GetRecordAsync waits on the same
            // semaphore, and SemaphoreSlim is not reentrant, so holding it here would block
            // forever. The pair reuses the mapping key, so the key check in GetRecordAsync passes;
            // a null ID still goes on to the filter builder as the value.
            var pair = new KeyValuePair<string, string>(fieldMappingsPair.Key, value);

            return await GetRecordAsync(fieldMappingsPair, pair, token);
        }

        async Task<int> IOrgActivityRepository.ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            // Returns the number of records passed in. A failure on any record throws instead, and
            // by then the records before it have already gone through Update or Create.
            return await SaveRecords(records, fieldMappingsPair, token);
        }

        /// <summary>
        /// Like the other members this path takes the semaphore, so it cannot overlap a running
        /// read or batch save.
        /// </summary>
        async Task<string> IOrgActivityRepository.ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            // Unlike ExecuteAsync, which resolves the table from the mapping key, this path uses
            // the repository's shared current table, and the mapping key is not used.
            var table = _braraVioRepository.Table;

            await _semaphore.WaitAsync(token);
            try
            {
                // SaveRecord is called directly because it takes no semaphore. The Update or
                // Create result is turned into a string, or null when it is null.
                return (await SaveRecord(table, record, fieldMappingsPair.Value, token))?.ToString();
            }
            finally
            {
                _semaphore.Release();
            }
        }

        #region Private Members

        /// <summary>
        /// Reads the rows of the table named by the mapping key whose dates fall in a window around
        /// the current UTC date, narrowed further by the table's stored prerequisite filter.
        /// </summary>
        private async Task<IEnumerable<object[]>> GetRecordsAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                var columns = new[] {fieldMappingsPair.Key};

                var read = GetOrgRead(null, columns);

                read.Fields = _braraVioRepository.GetFields(read.Table, fieldMappingsPair.Value, 2);

                var properties = read.Table.Properties;

                string filter = default;

                // If the property cannot be read, the method throws an ArgumentException naming
                // the property and the table; the finally block still releases the semaphore.
                if (!properties.TryReadProperty("OSOLS_AppointmentsSyncPrq", out filter))
                {
                    throw new ArgumentException(string.Format(ResourcesDecoder.ActivityPropertiesWrongValue, "OSOLS_AppointmentsSyncPrq", read.Table.Name));
                }

                // Item1 is used as the past-day count and Item2 as the future-day count passed to
                // GetDateRange.
                var fetchDays = properties.FetchDaysFromProperties();

                var pastDays = fetchDays.Item1;
                var futureDays = fetchDays.Item2;

                var range = DateTime.UtcNow.GetDateRange(pastDays, futureDays);

                // Keeps records whose Datum lies strictly after range[0] and whose end lies
                // strictly before range[1]. A DatumBis that converts to 0 is replaced by Datum, so
                // a record without an end is judged by its start. Both bounds are parsed as
                // dd.MM.yyyy, so GetDateRange must yield strings in that form, and a record
                // starting exactly on the lower bound is excluded.
                var ext = $" AND {fieldMappingsPair.Key}->Datum>StringToDate(\"{range[0]}\",\"dd.MM.yyyy\")" +
                          $" AND Iif(DateToDouble({fieldMappingsPair.Key}->DatumBis)=0,{fieldMappingsPair.Key}->Datum,{fieldMappingsPair.Key}->DatumBis)" +
                          $"<StringToDate(\"{range[1]}\",\"dd.MM.yyyy\")";

                // The appended text begins with AND, so it is joined onto the stored prerequisite
                // expression.
                filter += ext;

                read.Filter = _braraVioRepository.GetParserRequest(filter);

                // A fresh transform is created for each read and given the read description.
                var transform = Factory.Create<IOrgTransformArray<IEnumerable<object[]>>>();

                transform.OrgRead = read;

                return await _braraVioRepository.Read(transform, token);
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally // Release
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Fetches the one record whose ID equals idPair.Value from the table named by the mapping
        /// key. When idPair's key does not match that key, including a null idPair, it returns an
        /// empty array rather than null.
        /// </summary>
        private async Task<object[]> GetRecordAsync(KeyValuePair<string, string[,]> fieldMappingsPair, KeyValuePair<string, string>? idPair, CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                if (!string.Equals(fieldMappingsPair.Key, idPair?.Key))
                {
                    return Array.Empty<object>();
                }

                // The same three values, the table name, the column name ID and the ID value, feed
                // both GetOrgRead and GetIDFilter below.
                var columns = new[] {fieldMappingsPair.Key, "ID", idPair?.Value};

                var read = GetOrgRead(null, columns);

                read.Fields = _braraVioRepository.GetFields(read.Table, fieldMappingsPair.Value, 2);

                var filter = read.Table.Name.GetIDFilter(string.Empty, columns);

                // A null or empty filter throws ArgumentNullException before any read, and the
                // finally block still releases the semaphore.
                if (string.IsNullOrEmpty(filter))
                {
                    throw new ArgumentNullException("expression");
                }

                read.Filter = _braraVioRepository.GetParserRequest(filter);

                var transform = Factory.Create<IOrgTransformArray<IEnumerable<object[]>>>();

                transform.OrgRead = read;

                var result = await _braraVioRepository.Read(transform, token);

                // Only the first row is returned; the result is null when the read yields null or
                // no rows.
                return result?.FirstOrDefault();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally // Release
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Resolves the table once, then saves the records one after another within a single
        /// semaphore hold.
        /// </summary>
        private async Task<int> SaveRecords(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                var table = _braraVioRepository.GetTable(fieldMappingsPair.Key);

                foreach (var record in records)
                {
                    await SaveRecord(table, record, fieldMappingsPair.Value, token);
                }

                // An empty collection returns 0; only the table lookup has run.
                return records.Count();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally // Release
            {
                _semaphore.Release();
            }
        }

        /// <summary>
        /// Must run while the caller holds the semaphore, since it takes none itself.
        /// </summary>
        private async Task<object> SaveRecord(Table table, object[] record, string[,] fieldMappings, CancellationToken token)
        {
            try
            {
                // The third-last element is the record's ID, so an eight-element record is looked
                // up by index 5. Records need at least three elements. Only a non-null result that
                // unboxes to true leads to Update; null or false leads to Create.
                var result = await _braraVioRepository.Find(table, record[record.Length - 3], token, "ID");

                if (result != null && (bool) result)
                {
                    _ = record?.Length;


                    return await _braraVioRepository.Update(table, record, fieldMappings, token);
                }

                _ = record?.Length;

                return await _braraVioRepository.Create(table, record, fieldMappings, token);
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion Private Members
    }
}
