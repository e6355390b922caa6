/*
 * Holds shared state and the generic Outlook operations used by the item repositories.
 * OutlookBaseRepository holds the Outlook Application, the folder data and a static save counter
 * shared by every derived instance. OutlookRepository reads a folder table into a two-dimensional
 * array and hands it to a transformer, and it opens items by EntryID or creates them. It saves an
 * item in two steps: type-specific extensions set the fields, then the item is released, the
 * counter is raised and the tray text is updated. AppointmentItem and ContactItem are handled;
 * other item types raise NotImplementedException.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Folders;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;
using System;
using System.Threading;
using System.Threading.Tasks;
using Exception = System.Exception;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal abstract class OutlookBaseRepository : IOutlookBaseRepository
    {
        /// <summary>
        /// Static, so all repository instances and types share one count of saved items; Counter
        /// reads and writes this same field.
        /// </summary>
        protected static int _counter = 0;
        public virtual IOlFolderData OlFolderData { get; set; }
        public virtual Application Application { get; set; }
        public virtual int Counter { get => OutlookBaseRepository._counter; set => OutlookBaseRepository._counter = value; }
    }

    internal class OutlookRepository : OutlookBaseRepository, IOutlookRepository
    {
        async Task<T> IOutlookRepository.Read<T>(
            IOlTransformArray<T> transform, string[] exceptionalOlFields, CancellationToken token, bool isContactCheck)
        {
            // Opens the table, replaces its columns and reads all rows at once, all on a
            // thread-pool task.
            return await Task.Run(async () =>
            {
                NameSpace nameSpace = Application.GetNamespace("MAPI");
                Table itemsTable = transform.OlReadData.TargetFolder
                    .GetTable(transform.OlReadData.Filter, transform.OlReadData.TableContents);

                // The table's default columns are removed first, so each row holds exactly the
                // columns the repository's AddColumns callback adds, in its order.
                itemsTable.Columns.RemoveAll();
                transform.OlReadData.AddColumns(itemsTable, transform.OlReadData.FieldMappingsPair.Value);

                int? length = itemsTable?.GetRowCount();
                // An empty table returns default(T), which is null for reference result types such
                // as IEnumerable<object[]>.
                if (length == null || length <= 0) return default;
                // GetArray with the row count fetches every row in one call as a rows-by-columns
                // array. With 50 rows and 7 columns it is object[50,7].
                object array = itemsTable.GetArray((int)length);
                if (!(array is object[,] olArray)) throw new InvalidCastException("Failed to cast Outlook items to a 2D object array.");

                return await transform.Process(olArray, nameSpace, isContactCheck, exceptionalOlFields, token);
            });
        }

        async Task<object> IOutlookRepository.Save<T>(
            T olItem, object[] filteredOlItem,
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook)
        {
            // Only the view model's token is used; it is passed to the field mapping and checked
            // again before release.
            CancellationToken token = viewModel.CancellationTokenSource.Token;

            // 1. Set Field, properties of an Outlook item
            await SetOlItemFields(olItem, filteredOlItem, 
                fieldMappings, isStartedSyncOnOutlook, token);

            // 2. Save/Release Outlook item
            await SaveOlItem(viewModel, olItem, token);
            // Returns the same item instance it received.
            return olItem;
        }

        async Task<T> IOutlookRepository.Get<T>(object[] olItem, NameSpace nameSpace, object storeId)
        {
            return await Task.Run(() =>
            {
                // The EntryID is read from the second-to-last element, where the AddColumns
                // implementations place it. GetItemFromID with the folder's StoreID opens the item
                // in that store.
                string entryId = olItem[olItem.Length - 2].ToString();
                dynamic dynamicObject = nameSpace.GetItemFromID(entryId, storeId);
                // An item of another type, such as a contact when T is AppointmentItem, raises
                // InvalidCastException instead of returning null.
                if (!(dynamicObject is T dynamicItem))
                {
                    throw new InvalidCastException($"Unable to cast the Outlook item to type {typeof(T).Name}.");
                }

                return dynamicItem;
            }).ConfigureAwait(false);
        }

        async Task<T> IOutlookRepository.Add<T>(Folder targetFolder, OlItemType olItemType)
        {
            return await Task.Run(() =>
            {
                // Items.Add creates a new item of the requested type in the target folder. The
                // cast check catches a mismatch between olItemType and T.
                dynamic dynamicObject = targetFolder.Items.Add(olItemType);
                if (!(dynamicObject is T dynamicItem))
                {
                    throw new InvalidCastException($"Unable to cast the Outlook item to type {typeof(T).Name}.");
                }
                return dynamicItem;
            }).ConfigureAwait(false);
        }

        // Diese Methoden nehmen dynamic type auf, damit die Methoden anderer 
        // Outlook Elements selbst implementier werden können
        private async Task SetOlItemFields<T>(
            T olItem, object[] filteredOlItem, string[,] fieldMappings,
            bool isStartedSyncOnOutlook, CancellationToken token)
        {
            // Chooses the SetOlItemFields extension by the item's runtime type.
            switch (olItem)
            {
                case AppointmentItem appointmentItem:
                    await appointmentItem.SetOlItemFields(filteredOlItem, fieldMappings, isStartedSyncOnOutlook, token);
                    break;
                case ContactItem contactItem:
                    await contactItem.SetOlItemFields(filteredOlItem, fieldMappings, isStartedSyncOnOutlook, token);
                    break;
                default:
                    string message = $"Die Operation für diesen Objekt: {typeof(T).Name} ist nicht implementiert.";
                    throw new NotImplementedException(message);
            }
        }

        private async Task SaveOlItem<T>(INotifyIconPresenter viewModel, T olItem, CancellationToken token) where T : class
        {
            try
            {
                // If cancellation was requested before release, the release and the counter
                // increment are skipped.
                token.ThrowIfCancellationRequested();
                await ReleaseOlItem(olItem, token);
                // Interlocked keeps increments from concurrent saves from being lost. With 45
                // saved of 120 submitted, the tray shows "braraVio Outlook Sync" and "45/120
                // Datensätze synchronisiert." on two lines.
                Interlocked.Increment(ref OutlookBaseRepository._counter);
                viewModel.NotifyIconText = $"braraVio Outlook Sync\r\n{OutlookBaseRepository._counter}/{viewModel.SubmittedNumber} Datensätze synchronisiert.";
            }
            catch (OperationCanceledException)
            {
                // On cancellation the tray shows the last recorded SyncedNumber, and the exception
                // is not rethrown.
                viewModel.NotifyIconText = $"braraVio Outlook Sync\r\n{viewModel.SyncedNumber}/{viewModel.SubmittedNumber} Datensätze synchronisiert.";
            }
            catch (Exception)
            {
                // Ignorieren
                viewModel.WrongNumber++;
            }
            finally
            {
                // SyncedNumber is copied from the shared counter whether or not the save
                // succeeded. Other release failures only raise WrongNumber, so they do not reach
                // the caller.
                viewModel.SyncedNumber = OutlookBaseRepository._counter;
            }
        }

        private async Task ReleaseOlItem<T>(T olItem, CancellationToken token)
        {
            // Release is chosen by runtime type in the same way as SetOlItemFields; ReleaseSync
            // comes from the Outlook extension helpers.
            switch (olItem)
            {
                case AppointmentItem appointmentItem:
                    await appointmentItem.ReleaseSync(token);
                    break;
                case ContactItem contactItem:
                    await contactItem.ReleaseSync(token);
                    break;
                default:
                    string message = $"Die Operation für diesen Objekt: {typeof(T).Name} ist nicht implementiert.";
                    throw new NotImplementedException(message);
            }
        }
    }
}
