/*
 * Declares async queries and writes of object-array records, each driven by a field mapping given
 * as a string key paired with a string[,] grid.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio
{
    public interface IOrgActivityRepository : IOrgBaseRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token);

        Task<object[]> QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, bool isStartedSyncOnOutlook, CancellationToken token);
        
        /// <summary>
        /// Unlike the feature repository, neither write takes a user name; the batch form returns
        /// an int and the single form a string.
        /// </summary>
        Task<int> ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task<string> ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
    }
}
