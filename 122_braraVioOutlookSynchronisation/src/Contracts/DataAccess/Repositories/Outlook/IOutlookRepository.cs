/*
 * Declares generic Outlook item operations on top of the shared Outlook state: a transform-driven
 * read, and save, get and add for items constrained to reference types.
 */
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using System.Threading.Tasks;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook
{
    public interface IOutlookRepository : IOutlookBaseRepository
    {
        Task<T> Read<T>(IOlTransformArray<T> transform, string[] exceptionalOlFields, CancellationToken token, bool isContactCheck = false);

        Task<object> Save<T>(T olItem, object[] filteredOlItem, string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook) where T : class;
        /// <summary>
        /// Get receives a NameSpace and an untyped store identifier together with the row array.
        /// </summary>
        Task<T> Get<T>(object[] olItem, NameSpace nameSpace, object storeId) where T : class;
        Task<T> Add<T>(Folder targetFolder, OlItemType olItemType) where T : class;
    }
}
