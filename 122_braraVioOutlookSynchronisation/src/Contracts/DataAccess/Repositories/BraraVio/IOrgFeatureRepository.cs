/*
 * Declares async queries and writes of object-array records, each driven by a field mapping given
 * as a string key paired with a string[,] grid; the list query and both writes also take a user
 * name.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio
{
    public interface IOrgFeatureRepository : IOrgBaseRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, bool isStartedSyncOnOutlook, CancellationToken token);

        Task<object[]> QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token);
        
        /// <summary>
        /// Batch writes return an int and single writes return a string.
        /// </summary>
        Task<int> ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        Task<string> ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
    }
}
