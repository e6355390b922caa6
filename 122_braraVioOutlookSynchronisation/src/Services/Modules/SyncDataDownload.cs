/*
 * Runs the download step of a synchronization. For every field mapping it asks the syncable to
 * retrieve database records and Outlook items, then waits for all of those tasks together.
 * DownloadAsync is a lazy iterator, so the retrieval calls happen only while ExecuteDownloadAsync
 * walks through it. Errors are reported on the view model before they are rethrown.
 */
namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    /// <summary>
    /// Class that inherits from the instance of the board implementations described in
    /// the <see cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataDownload{T}"/>.
    /// </summary>
    /// <inheritdoc cref="AbstractModule"/>
    /// <inheritdoc cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataDownload{T}"/>
    internal class SyncDataDownload : AbstractModule, Contracts.Services.Modules.ISyncDataDownload<Contracts.Gateways.Selections.ISyncable>
    {
        /// <inheritdoc cref="AbstractModule"/>
        async System.Threading.Tasks.Task
            Contracts.Services.Modules.ISyncDataDownload<Contracts.Gateways.Selections.ISyncable>.ExecuteDownloadAsync
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel,
                System.Collections.Generic.Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName
            )
        {
            try
            {
                // Filling the list makes every retrieval call before anything is awaited. With two
                // mappings the list holds four tasks: one records task and one Outlook items task
                // per mapping.
                System.Collections.Generic.List<System.Threading.Tasks.Task> tasks = new System.Collections.Generic.List<System.Threading.Tasks.Task>();
                foreach (System.Threading.Tasks.Task task in DownloadAsync(syncable, 
                                                                           fieldMappingsDictionary,
                                                                           userName,
                                                                           viewModel.CancellationTokenSource.Token))
                {
                    tasks.Add(task);
                }
                // WhenAll finishes only when every task has ended. If a task faults, the await
                // rethrows the first exception. If tasks were cancelled and none faulted, it
                // throws an OperationCanceledException.
                await System.Threading.Tasks.Task.WhenAll(tasks);
            }
            catch (System.OperationCanceledException oce)
            {
                // A cancellation only sets the balloon text. Other failures go through
                // SetSyncResult, which disposes the cancellation source, clears IsBusy and faults
                // the completion source.
                viewModel.BalloonTipText = Shared.Constants.TrayIcon.BalloonTipText.InitializationCancelled;
                throw oce;
            }
            catch (System.Exception ex)
            {
                SetSyncResult(viewModel, Shared.Constants.TrayIcon.BalloonTipText.InitializationCancelled, ex);
                throw ex;
            }
        }

        private static System.Collections.Generic.IEnumerable<System.Threading.Tasks.Task> DownloadAsync
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                System.Collections.Generic.Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName,
                System.Threading.CancellationToken token
            )
        {
            // An empty dictionary yields no tasks, and WhenAll over the empty list completes at
            // once.
            foreach (var fieldMappingsKeyValuePair in fieldMappingsDictionary)
            {
                yield return syncable.RetrieveRecords(fieldMappingsKeyValuePair, userName, token);
                yield return syncable.RetrieveOlItems(fieldMappingsKeyValuePair, token);
            }
        }
    }
}
