/*
 * Stores the compared records and Outlook items and closes the synchronization run on the view
 * model. ExecuteSaveAsync chooses between two paths. SequentialStorage passes only the first field
 * mapping to the syncable's SaveSequentially. ParallelStorage starts a record save and an Outlook
 * item save for every mapping and awaits them all. In every outcome, SetSyncResult writes the
 * final balloon text and settles the view model's completion source, and the syncable's counter is
 * reset afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Services.Modules
{
    /// <summary>
    /// Class that inherits from the instance of the board implementations described in
    /// the <see cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataSave{T}"/>.
    /// </summary>
    /// <inheritdoc cref="AbstractModule"/>
    /// <inheritdoc cref="braraVio.Outlook.Synchronisation.Contracts.Services.Modules.ISyncDataSave{T}"/>
    internal class SyncDataSave : AbstractModule, Contracts.Services.Modules.ISyncDataSave<Contracts.Gateways.Selections.ISyncable>
    {
        /// <inheritdoc cref="AbstractModule"/>
        public async Task ExecuteSaveAsync
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                IEnumerable<object[]> records,
                IEnumerable<object[]> olItems,
                Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel
            )
        {
            // These messages are built before the try block, so a failure while formatting them
            // escapes without SetSyncResult or ResetCounter being called.
            string olItemName = Shared.Helpers.Extensions.System.SysString.GetDataTypeName(syncable.DataType);
            string exMessage = string.Format(Shared.Constants.TrayIcon.BalloonTipText.SynchronizationAborted, olItemName);
            string compMessage = string.Format(Shared.Constants.TrayIcon.BalloonTipText.SynchronizationComplete, olItemName);

            try
            {
                switch (syncable.SynchronizationType)
                {
                    // Only the Duplicated type is stored sequentially. Differenced, Synchronized
                    // and any unlisted value all take the parallel path.
                    case Shared.Enums.Syncing.SyncingType.Duplicated:
                        await SequentialStorage(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel);
                        break;
                    case Shared.Enums.Syncing.SyncingType.Differenced:
                    case Shared.Enums.Syncing.SyncingType.Synchronized:
                    default:
                        await ParallelStorage(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel);
                        break;
                }
                
                // The cancellation request is read before SetSyncResult disposes the source. A run
                // that was cancelled without throwing still gives the completion source a normal
                // result, but with the aborted message.
                string balloonTipText = viewModel.CancellationTokenSource.IsCancellationRequested ? exMessage : compMessage;
                SetSyncResult(viewModel, balloonTipText);
            }
            catch (OperationCanceledException oce)
            {
                // A cancelled save calls SetSyncResult without the exception. The completion
                // source therefore gets a normal result rather than a fault, and the exception is
                // then rethrown.
                SetSyncResult(viewModel, exMessage);
                throw oce;
            }
            catch (Exception ex)
            {
                // Other failures fault the completion source with an exception that wraps the
                // original one.
                SetSyncResult(viewModel, exMessage, ex);
                throw ex;
            }
            finally
            {
                // This runs after success, cancellation and failure alike, and always after
                // SetSyncResult has finished.
                syncable.ResetCounter();
            }
        }

        /// <inheritdoc cref="AbstractModule"/>
        private async Task ParallelStorage
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                IEnumerable<object[]> records,
                IEnumerable<object[]> olItems,
                Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel
            )
        {
            System.Collections.Generic.List<System.Threading.Tasks.Task> tasks = new System.Collections.Generic.List<System.Threading.Tasks.Task>();
            foreach (Task task in GetTasks(syncable, records, olItems, fieldMappingsDictionary, userName, viewModel))
            {
                tasks.Add(task);
            }
            // Every save call is made while the list is being filled, so the saves may overlap.
            // WhenAll rethrows the first fault, or an OperationCanceledException if tasks were
            // only cancelled.
            await Task.WhenAll(tasks);
        }

        /// <inheritdoc cref="AbstractModule"/>
        private async Task SequentialStorage
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                IEnumerable<object[]> records,
                IEnumerable<object[]> olItems,
                Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel
            )
        {
            // FirstOrDefault ignores any further mappings. With an empty dictionary it returns a
            // default pair whose key and value are null, and that pair is still passed on.
            KeyValuePair<string, string[,]> fieldMappingsItem = fieldMappingsDictionary.FirstOrDefault();
                await syncable.SaveSequentially(records, olItems, fieldMappingsItem, userName, viewModel);
        }

        /// <inheritdoc cref="AbstractModule"/>
        private IEnumerable<Task> GetTasks
            (
                Contracts.Gateways.Selections.ISyncable syncable,
                IEnumerable<object[]> records,
                IEnumerable<object[]> olItems,
                Dictionary<string, string[,]> fieldMappingsDictionary,
                string userName,
                Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter viewModel
            )
        {
            foreach (var fieldMappingsItem in fieldMappingsDictionary)
            {
                // Record saves receive only the token, while Outlook item saves receive the whole
                // view model. Two mappings yield four tasks.
                yield return syncable.SaveRecords(records, fieldMappingsItem, userName, viewModel.CancellationTokenSource.Token);
                yield return syncable.SaveOlItems(olItems, fieldMappingsItem, userName, viewModel);
            }
        }
    }
}
