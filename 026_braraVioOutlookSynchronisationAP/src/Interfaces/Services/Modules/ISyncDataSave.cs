/*
 * The save-phase service; it takes records and Outlook items, such as a comparison's result, plus
 * the field mappings and a user name.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules
{
    /// <summary>
    /// Contravariant in T, so one service typed on ISyncable covers all derived syncables.
    /// </summary>
    public interface ISyncDataSave<in T> where T : ISyncable
    {
        Task ExecuteSaveAsync(T syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsPairs, string userName, INotifyIconPresenter viewModel);
    }
}
