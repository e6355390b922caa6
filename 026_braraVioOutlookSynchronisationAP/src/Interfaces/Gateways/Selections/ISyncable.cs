/*
 * Declares the sync of one item kind with CRM tables at two grains. Download, Reload, Compare and
 * Save each take a service typed on ISyncable, a progress presenter and the whole field-mapping
 * dictionary. The Retrieve, Reload and Save steps take a single entry of that dictionary, which is
 * a key with its two-dimensional string array. Compare yields records and Outlook items in the
 * shape that Save accepts.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections
{
    /// <summary>
    /// A sync of one kind of Outlook item with CRM tables: download, reload, compare, save.
    /// </summary>
    public interface ISyncable : IOlItem
    {
        Task Download(ISyncDataDownload<ISyncable> syncDataDownload, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs, string userName);
        Task Reload(ISyncDataReload<ISyncable> syncDataReload, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);
        /// <summary>
        /// The tuple names match IOlItem's Records and OlItems and the records and olItems
        /// parameters of Save.
        /// </summary>
        Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> Compare(ISyncDataComparison<ISyncable> syncDataComparison, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsPairs);
        Task Save(ISyncDataSave<ISyncable> saveService, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsPairs, string userName, INotifyIconPresenter viewModel);
        /// <summary>
        /// Among the fine-grained steps, only RetrieveRecords and the three save steps take the
        /// user name.
        /// </summary>
        Task RetrieveRecords(KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        Task RetrieveOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task ReloadRecords(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task ReloadOlItems(KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token);
        Task<(IEnumerable<object[]> Records, IEnumerable<object[]> OlItems)> CompareObjects(Dictionary<string, string[,]> fieldMappingsPairs, CancellationToken token);
        Task SaveRecords(IEnumerable<object[]> records, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, CancellationToken token);
        /// <summary>
        /// Unlike the other steps, SaveOlItems and SaveSequentially take the presenter instead of a
        /// cancellation token.
        /// </summary>
        Task SaveOlItems(IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel);
        Task SaveSequentially(IEnumerable<object[]> records, IEnumerable<object[]> olItems, KeyValuePair<string, string[,]> fieldMappingsPair, string userName, INotifyIconPresenter viewModel);
        void ResetCounter();
    }
}
