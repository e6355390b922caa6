/*
 * Declares reads and writes of Outlook appointment rows as object arrays, each keyed by a named
 * string[,] field mapping.
 */
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook
{
    public interface IOlAppointmentItemRepository : IOutlookBaseRepository
    {
        /// <summary>
        /// Unlike the contact repository's query, this one also takes a string filter.
        /// </summary>
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string filter, CancellationToken token);
        Task<object[]> QuerySingleAsync(KeyValuePair<string, string[,]> fieldMappingsPair, object orgId, object orgTable, CancellationToken token, bool isStartedSyncOnOutlook = false);

        /// <summary>
        /// The write takes no cancellation token, and isStartedSyncOnOutlook defaults to false.
        /// </summary>
        Task ExecuteAsync(IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems
            , string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook = false);
    }
}
