/*
 * Defines an Outlook-linked item that can be downloaded, compared and saved. Each of these steps
 * takes a service typed on ISyncable, the notification presenter, and a dictionary of field
 * mappings keyed by string. Compare's tuple of records and Outlook items has the shape that Save
 * and SaveSequentially accept, so its output can be passed straight on.
 */
using braraVio.Outlook.Synchronisation.Contracts.Services.Modules;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections
{
    public interface ISyncable : IOlItem
    {
        Task Download(ISyncDataDownload<ISyncable> syncDataDownload, INotifyIconPresenter viewModel,
            Dictionary<string, string[,]> fieldMappingsPairs, string userName);

        /// <summary>
        /// Returns two sequences of object rows that match the records and olItems parameters of
        /// Save, SaveOlItems and SaveSequentially.
        /// </summary>
        Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> Compare(ISyncDataComparison<ISyncable> syncDataComparison,
            INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);

        Task Save(ISyncDataSave<ISyncable> saveService, IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            Dictionary<string, string[,]> fieldMappingsPairs, string userName, INotifyIconPresenter viewModel);

        /// <summary>
        /// Takes a single entry of the fieldMappingsPairs dictionary rather than the whole
        /// dictionary, as do the other per-pair members below.
        /// </summary>
        Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);

        Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);

        Task<(IEnumerable<object[]> records, IEnumerable<object[]> olItems)> CompareObjects(
            Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token);

        Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, CancellationToken token);

        Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair,
            string userName, INotifyIconPresenter viewModel);

        Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems,
            KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel);

        void ResetCounter();
    }
}
