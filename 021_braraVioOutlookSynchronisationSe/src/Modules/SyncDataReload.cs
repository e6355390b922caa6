/*
 * Reloads records and OlItems for every field-mapping entry at once, waits for all reload tasks,
 * and reflects cancellation or failure in the view model before rethrowing.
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
    internal class SyncDataReload : AbstractModule, ISyncDataReload<ISyncable>
    {
        async Task ISyncDataReload<ISyncable>.ExecuteReloadAsync(ISyncable syncable, INotifyIconPresenter viewModel, Dictionary<string, string[,]> fieldMappingsDictionary)
        {
            try
            {
                var reloadTasks = new List<Task>();
                // The list is filled inside the try, so an exception thrown while a reload call is
                // being made is handled the same way as one raised by awaiting.
                foreach (var item in ReloadAsync(syncable, fieldMappingsDictionary, viewModel))
                {
                    reloadTasks.Add(item);
                }
                // Awaiting WhenAll rethrows one of the failures; if the tasks were only canceled,
                // it throws an OperationCanceledException that the first catch receives.
                await Task.WhenAll(reloadTasks);
            }
            catch (OperationCanceledException)
            {
                // Cancellation only updates the balloon text and leaves the TaskCompletionSource
                // untouched.
                viewModel.BalloonTipText = ResourcesDecoder.ReloadingCancelled;
                throw;
            }
            catch (Exception ex)
            {
                SetSyncResult(viewModel, ResourcesDecoder.ReloadingCancelled, ex);
                throw;
            }
        }
        private static IEnumerable<Task> ReloadAsync(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, INotifyIconPresenter viewModel)
        {
            foreach (var fieldMappingItem in fieldMappingsDictionary)
            {
                yield return syncable.ReloadRecords(fieldMappingItem, viewModel.CancellationTokenSource.Token);
                yield return syncable.ReloadOlItems(fieldMappingItem, viewModel.CancellationTokenSource.Token);
            }
        }
    }
}
