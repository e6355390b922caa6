/*
 * Stores compared records and OlItems, choosing by the syncable's synchronisation type between one
 * sequential save and parallel saves per field-mapping entry. The outcome becomes the view model's
 * final balloon message and task result, and every path ends with the syncable's counter reset.
 */
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    internal class SyncDataSave : AbstractModule, ISyncDataSave<ISyncable>
    {

        public async Task ExecuteSaveAsync(ISyncable syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsDictionary, string userName, INotifyIconPresenter viewModel)
        {
            // Both messages are built before the save so that every branch, including each catch,
            // can use text carrying the data type's display name.
            var labelType = syncable.DataType.GetDataTypeName();
            var exMessage = string.Format(ResourcesDecoder.SynchronizationAborted, labelType);
            var compMessage = string.Format(ResourcesDecoder.SynchronizationComplete, labelType);
            try
            {
                switch (syncable.SynchronizationType)
                {
                    case SyncingType.Default:
                        await SequentialStorage(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel);
                        break;
                    default:
                        await ParallelStorage(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel);
                        break;
                }
                // A save that finishes without throwing after cancellation was requested still
                // gets the aborted message, but the task completes with a result rather than an
                // exception.
                var advancedMessage = viewModel.CancellationTokenSource.IsCancellationRequested ? exMessage : compMessage;
                SetSyncResult(viewModel, advancedMessage);
            }
            catch (OperationCanceledException)
            {
                // No exception is passed, so SetSyncResult completes the TaskCompletionSource with
                // the counter summary even though the cancellation is rethrown to the caller.
                SetSyncResult(viewModel, exMessage);
                throw;
            }
            catch (InvalidOperationException ex)
            {
                // This branch skips SetSyncResult: the balloon text stays as it was and the task
                // receives the original exception unwrapped.
                viewModel.IsBusy = false;
                viewModel.TaskCompletionSource.SetException(ex);
                throw;
            }
            catch (Exception ex)
            {
                SetSyncResult(viewModel, exMessage, ex);
                throw;
            }
            finally
            {
                // Runs after success, cancellation and failure alike.
                syncable.ResetCounter();
            }
        }
        private async Task ParallelStorage(ISyncable syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsDictionary, string userName, INotifyIconPresenter viewModel)
        {
            var orgItemsAsync = new List<Task>();
            // Two tasks per mapping entry, all created before WhenAll; record saves receive only
            // the token, while OlItem saves receive the whole view model.
            foreach (var item in GetTasks(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel))
            {
                orgItemsAsync.Add(item);
            }
            await Task.WhenAll(orgItemsAsync);
        }
        private async Task SequentialStorage(ISyncable syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsDictionary, string userName, INotifyIconPresenter viewModel)
        {
            // Only the first mapping entry is used; with an empty dictionary FirstOrDefault yields
            // a pair whose key and value are null.
            var fieldMappingsKeyValuePair = fieldMappingsDictionary.FirstOrDefault();
            await syncable.SaveSequentially(records, olItems, fieldMappingsKeyValuePair, userName, viewModel);
        }
        private IEnumerable<Task> GetTasks(ISyncable syncable, IEnumerable<object[]> records, IEnumerable<object[]> olItems, Dictionary<string, string[,]> fieldMappingsDictionary, string userName, INotifyIconPresenter viewModel)
        {
            foreach (var fieldMappingsItem in fieldMappingsDictionary)
            {
                yield return syncable.SaveRecords(records, fieldMappingsItem, userName, viewModel.CancellationTokenSource.Token);
                yield return syncable.SaveOlItems(olItems, fieldMappingsItem, userName, viewModel);
            }
        }
    }
}
