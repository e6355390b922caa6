/*
 * Runs a comparison for a syncable and returns two sequences of object rows, Values and OlItems;
 * in T lets an ISyncable implementation stand where a derived-type one is expected.
 */
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.Services.Modules
{
    public interface ISyncDataComparison<in T> where T : ISyncable
    {
        Task<(IEnumerable<object[]> Values, IEnumerable<object[]> OlItems)> ExecuteComparisonAsync(T syncable,
            INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);
    }
}
