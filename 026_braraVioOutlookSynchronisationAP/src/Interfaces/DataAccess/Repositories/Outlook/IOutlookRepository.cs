/*
 * Generic Outlook item access, typed by the caller's T. Reads turn items into rows through a
 * transform, lookups and adds work against a target folder, and saves report to a
 * notification-area presenter.
 */
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook
{
    /// <summary>
    /// Reads, finds, adds, saves and deletes Outlook items.
    /// </summary>
    public interface IOutlookRepository : IOutlookBaseRepository
    {
        Task<T> Read<T>(IOlTransformArray<T> transform, string[] exceptionalOlFields, CancellationToken token);
        /// <summary>
        /// Save, Get and Add require T to be a reference type; Read, Find and both delete calls do
        /// not.
        /// </summary>
        Task<object> Save<T>(T olItem, object[] filteredOlItem, string[,] fieldMappings, INotifyIconPresenter viewModel) where T : class;
        Task<T> Find<T>(Folder targetFolder, object[] olItem, CancellationToken token);
        Task<T> Get<T>(object[] olItem, object storeId, CancellationToken token) where T : class;
        Task<T> Add<T>(Folder targetFolder, OlItemType olItemType, CancellationToken token) where T : class;
        Task<bool> SafeDelete<T>(T olItem, CancellationToken token);
        Task<bool> Delete<T>(T olItem, CancellationToken token);
    }
}
