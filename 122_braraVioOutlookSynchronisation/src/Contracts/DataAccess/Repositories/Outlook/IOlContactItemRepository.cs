/*
 * Declares reads and writes of Outlook contact rows as object arrays, each driven by a named field
 * mapping or by its string[,] grid alone.
 */
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook
{
    public interface IOlContactItemRepository : IOutlookBaseRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        /// <summary>
        /// orgId and orgTable are untyped objects, and the token comes before the optional flag, so
        /// callers must always pass it.
        /// </summary>
        Task<object[]> QuerySingleAsync(KeyValuePair<string, string[,]> fieldMappingsPair, object orgId, object orgTable, CancellationToken token, bool isStartedSyncOnOutlook = false);

        Task ExecuteAsync(IEnumerable<object[]> items, IEnumerable<object[]> filteredItems
            , string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook = false);
    }
}
