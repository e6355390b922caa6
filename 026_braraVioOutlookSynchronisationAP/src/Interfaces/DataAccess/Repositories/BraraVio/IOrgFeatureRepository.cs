/*
 * Feature-record access for the sync. Batch queries and all writes are scoped by a user name, the
 * single lookup uses only the mapping pair, and the existence check and delete work by an orgId
 * and a table name.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// The records a user marked with the feature "OutlookFavorit" (contacts to synchronise).
    /// </summary>
    public interface IOrgFeatureRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        Task<object[]> QuerySingleOrDefaultAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task<bool> QueryAreExistingFeaturesAsync(object orgId, string tableName, CancellationToken token);
        Task<int> ExecuteAsync(ICollection<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        Task<string> ExecuteSingleAsync(object[] record, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        /// <summary>
        /// Unlike the write calls, deletion is keyed by orgId and table, not by mapped rows, and it
        /// answers with an IDeleteResult.
        /// </summary>
        Task<IDeleteResult> ExecuteDeletingFeatureAsync(object orgId, string tableName, CancellationToken token);
    }
}
