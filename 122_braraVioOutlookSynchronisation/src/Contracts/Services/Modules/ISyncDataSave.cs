/*
 * Saves the records and olItems sequences for a syncable asynchronously with the field mappings,
 * user name and presenter; its parameters mirror ISyncable.Save, which receives an
 * ISyncDataSave<ISyncable>.
 */
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.Services.Modules
{
    public interface ISyncDataSave<in T> where T : ISyncable
    {
        Task ExecuteSaveAsync(T syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            Dictionary<string, string[,]> fieldMappingsPairs, string userName, INotifyIconPresenter viewModel);
    }
}
