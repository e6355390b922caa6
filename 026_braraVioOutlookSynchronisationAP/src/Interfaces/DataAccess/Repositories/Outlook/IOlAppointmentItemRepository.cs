/*
 * Outlook appointment access for the sync. Unlike the contact repository, its queries also take a
 * filter string, and its batch write reports progress to a notification-area presenter.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook
{
    /// <summary>
    /// The appointments of the appointments target folder as rows of objects.
    /// </summary>
    public interface IOlAppointmentItemRepository
    {
        Task<IEnumerable<object[]>> QueryAsync(KeyValuePair<string, string[,]> fieldMappingsPair, string filter, CancellationToken token);
        Task<object[]> QuerySingleAsync(KeyValuePair<string, string[,]> fieldMappingsPair, object[] olItem, CancellationToken token);
        /// <summary>
        /// ExecuteAsync takes no cancellation token, so this contract gives no way to cancel a
        /// started batch write.
        /// </summary>
        Task ExecuteAsync(IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel);
        Task<bool> ExecuteSingleDelete(object[] olItem, CancellationToken token);
    }
}
