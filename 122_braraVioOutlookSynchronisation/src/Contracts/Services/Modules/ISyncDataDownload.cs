/*
 * Runs an asynchronous download for a syncable, given the notification presenter, the field
 * mappings and a user name; ISyncable.Download receives it as ISyncDataDownload<ISyncable>.
 */
using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.Services.Modules
{
    public interface ISyncDataDownload<in T> where T : ISyncable
    {
        Task ExecuteDownloadAsync(T syncable, INotifyIconPresenter viewModel,
            Dictionary<string, string[,]> fieldMappingsPairs, string userName);
    }
}
