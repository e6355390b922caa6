/*
 * Runs the initial download step: for each field-mapping entry the syncable retrieves records and
 * OlItems, and all retrievals are awaited together, with cancellation rethrown but other failures
 * only reported.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    internal class SyncDataDownload : AbstractModule, ISyncDataDownload<ISyncable>
    {
        async Task ISyncDataDownload<ISyncable>.ExecuteDownloadAsync(ISyncable syncable, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsDictionary, string userName)
        {
            var orgItemsAsync = new List<Task>();
            // The iterator is drained into a list before awaiting, so every retrieval call is made
            // first; two mapping entries give four tasks, records and OlItems for the first entry,
            // then for the second.
            foreach (var item in DownloadAsync(syncable, fieldMappingsDictionary, userName, viewModel.CancellationTokenSource.Token))
            {
                orgItemsAsync.Add(item);
            }
            try
            {
                await Task.WhenAll(orgItemsAsync);
            }
            catch (OperationCanceledException)
            {
                viewModel.BalloonTipText = ResourcesDecoder.InitializationCancelled;
                throw;
            }
            catch (Exception ex)
            {
                // isInitialize makes the balloon show only the exception message; the exception is
                // not rethrown, so the returned task completes normally and the failure reaches
                // callers only through the TaskCompletionSource.
                SetSyncResult(viewModel, ResourcesDecoder.InitializationCancelled, ex, true);
            }
        }

        private static IEnumerable<Task> DownloadAsync(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, string userName, CancellationToken token)
        {
            foreach (var fieldMappingsKeyValuePair in fieldMappingsDictionary)
            {
                yield return syncable.RetrieveRecords(fieldMappingsKeyValuePair, userName, token);
                yield return syncable.RetrieveOlItems(fieldMappingsKeyValuePair, token);
            }
        }
    }
}
