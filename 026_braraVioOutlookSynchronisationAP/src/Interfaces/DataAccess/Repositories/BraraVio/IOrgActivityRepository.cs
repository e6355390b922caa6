/*
 * Activity access for the sync. Each field-mappings pair joins a string key with a string[,]
 * mapping table, and records travel as object arrays in both directions.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// The activities (appointments) to synchronise.
    /// </summary>
    public interface IOrgActivityRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task<object[]> QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        /// <summary>
        /// Batch writes take a collection and report an int; single writes report a string.
        /// </summary>
        Task<int> ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task<string> ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
    }
}
