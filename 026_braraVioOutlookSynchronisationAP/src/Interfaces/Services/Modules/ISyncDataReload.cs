/*
 * The reload-phase service that ISyncable.Reload receives, along with a progress presenter and the
 * field mappings.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules
{
    /// <summary>
    /// Contravariant in T, so a service typed on ISyncable fits any derived syncable.
    /// </summary>
    public interface ISyncDataReload<in T> where T : ISyncable
    {
        Task ExecuteReloadAsync(T syncable, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);
    }
}
