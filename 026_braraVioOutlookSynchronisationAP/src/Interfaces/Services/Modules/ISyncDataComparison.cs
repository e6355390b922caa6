/*
 * The compare-phase service that ISyncable.Compare receives; it returns records and Outlook items
 * as a pair.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules
{
    /// <summary>
    /// Contravariant in T, so a service typed on ISyncable also fits narrower types such as
    /// IOlContactItem.
    /// </summary>
    public interface ISyncDataComparison<in T> where T : ISyncable
    {
        Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> ExecuteComparisonAsync(T syncable, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);
    }
}
