/*
 * Wraps the Outlook object model for the synchronisation. It reads folder tables into arrays and
 * finds, fetches, adds, fills, saves and deletes appointment and contact items. Most members run
 * their Outlook calls inside Task.Run with the caller's token and ConfigureAwait(false). Find and
 * Get share one item-array layout: the third-last element is matched against orgID, the
 * second-last is the Outlook entry ID and the last is the table name. Saving fills an item's
 * fields, then releases it through the type's sync helper and updates the notification area
 * counters from the shared _counter.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.API.Constants.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using Exception = System.Exception;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal class OutlookRepository : OutlookBaseRepository, IOutlookRepository, IOutlookBaseRepository
    {
        public OutlookRepository(IOlFolderData olFolderData) : base(olFolderData)
        {
        }

        async Task<T> IOutlookRepository.Read<T>(IOlTransformArray<T> transform, string[] exceptionalOlFields, CancellationToken token)
        {
            return await Task.Run(async () =>
            {
                // The default columns are removed so that only the columns the AddColumns delegate
                // adds from the field mappings are read.
                var table = transform.OlReadData.TargetFolder.GetTable(transform.OlReadData.Filter, transform.OlReadData.TableContents);

                table.Columns.RemoveAll();

                transform.OlReadData.AddColumns.Invoke(table, transform.OlReadData.FieldMappingsPair.Value);

                var rowCount = table?.GetRowCount();

                // An empty table returns default(T), not an empty collection, so callers must
                // handle null for reference types.
                if (rowCount.Value <= 0)
                {
                    return default(T);
                }

                // GetArray returns up to rowCount rows as a rows-by-columns array; anything that
                // is not object[,] throws InvalidCastException.
                var rows = table.GetArray(rowCount.Value) as object[,];

                if (rows == null)
                {
                    throw new InvalidCastException(ResourcesDecoder.InvalidCastTo2D);
                }

                // Process receives the Outlook namespace from the base class together with
                // exceptionalOlFields.
                return await transform.Process(rows, _nameSpace, exceptionalOlFields, token);
            }, token).ConfigureAwait(false);
        }

        async Task<object> IOutlookRepository.Save<T>(T olItem, object[] filteredOlItem, string[,] fieldMappings, INotifyIconPresenter viewModel)
        {
            // Returns the same item it was given. Errors from setting fields or an unsupported
            // type propagate, but errors during the release are absorbed by SaveOlItem and only
            // counted, so a returned item does not prove it was saved.
            var token = viewModel.CancellationTokenSource.Token;

            _ = filteredOlItem?.Length;

            await SetOlItemFields(olItem, filteredOlItem, fieldMappings, token);

            await SaveOlItem(viewModel, olItem, token);

            return olItem;
        }

        async Task<T> IOutlookRepository.Find<T>(Folder targetFolder, object[] olItem, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                var id = olItem[olItem.Length - 3];
                var tableName = olItem[olItem.Length - 1];

                // Matches items whose orgID and orgTable custom properties equal the record's ID
                // and table name. The properties are addressed through the custom property schema
                // GUID in upper case. Items.Find gives the first match or null, and a match of
                // another type also yields default(T).
                var filter = string.Format(ResourcesDecoder.FilterQueryTemplate, SchemasGuid.CustomProperty.ToString().ToUpper(), "orgID", id, "orgTable", tableName);

                var item = targetFolder.Items.Find(filter);

                if (item is T found)
                {
                    return found;
                }

                return default(T);
            }, token).ConfigureAwait(false);
        }

        async Task<T> IOutlookRepository.Get<T>(object[] olItem, object storeId, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                // The entry ID comes from the second-last element and, with storeId, locates the
                // item. An item that is not a T throws InvalidCastException instead of returning
                // null.
                var entryId = olItem[olItem.Length - 2].ToString();

                var item = _nameSpace.GetItemFromID(entryId, storeId) as T;

                if (item == null)
                {
                    throw new InvalidCastException(string.Format(ResourcesDecoder.UnableCastOutlookItem, typeof(T).Name));
                }

                return item;
            }, token).ConfigureAwait(false);
        }

        async Task<T> IOutlookRepository.Add<T>(Folder targetFolder, OlItemType olItemType, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                // The item is created in the folder first; if it is not a T, an
                // InvalidCastException follows.
                var item = targetFolder.Items.Add(olItemType) as T;

                if (item == null)
                {
                    throw new InvalidCastException(string.Format(ResourcesDecoder.UnableCastOutlookItem, typeof(T).Name));
                }

                return item;
            }, token).ConfigureAwait(false);
        }

        async Task<bool> IOutlookRepository.SafeDelete<T>(T olItem, CancellationToken token)
        {
            return await Task.Run(async () =>
            {
                // Only appointments and contacts are handled. Any other type, task items included,
                // throws NotImplementedException here, although Delete accepts tasks.
                switch (olItem)
                {
                    case AppointmentItem appointmentItem:
                        Application.ActiveExplorer().ClearSelection();

                        appointmentItem.GetInspector?.Close(OlInspectorClose.olDiscard);

                        // A fixed 150 ms pause, which ignores the token, separates closing the
                        // inspector without saving from reading Saved and Conflicts.
                        await Task.Delay(150);

                        // The item is deleted only when it has no unsaved changes and no
                        // conflicts. Otherwise it is left in place, yet the method still returns
                        // true.
                        if (appointmentItem.Saved && appointmentItem.Conflicts.Count == 0)
                        {
                            await ((IOutlookRepository) this).Delete(appointmentItem, token);
                        }
                        break;

                    case ContactItem contactItem:
                        Application.ActiveExplorer().ClearSelection();

                        contactItem.GetInspector?.Close(OlInspectorClose.olDiscard);

                        await Task.Delay(150);

                        if (contactItem.Saved && contactItem.Conflicts.Count == 0)
                        {
                            await ((IOutlookRepository) this).Delete(contactItem, token);
                        }
                        break;

                    default:
                        throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, typeof(T).Name));
                }

                return true;
            }, token).ConfigureAwait(false);
        }

        async Task<bool> IOutlookRepository.Delete<T>(T olItem, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                try
                {
                    // Deletes contacts, appointments and tasks directly, with no state checks, and
                    // returns true afterwards; any other type throws NotImplementedException.
                    switch (olItem)
                    {
                        case ContactItem contactItem:
                            contactItem.Delete();
                            break;

                        case AppointmentItem appointmentItem:
                            appointmentItem.Delete();
                            break;

                        case TaskItem taskItem:
                            taskItem.Delete();
                            break;

                        default:
                            throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, typeof(T).Name));
                    }
                }
                catch (Exception)
                {
                    throw;
                }

                return true;
            }, token).ConfigureAwait(false);
        }

        #region Private Members

        private async Task SetOlItemFields<T>(T olItem, object[] filteredOlItem, string[,] fieldMappings, CancellationToken token)
        {
            // An unsupported type throws here, before any release or counter update takes place.
            switch (olItem)
            {
                case AppointmentItem appointmentItem:
                    await OlAppointment.SetOlItemFields(appointmentItem, filteredOlItem, fieldMappings, token);
                    break;

                case ContactItem contactItem:
                    await OlContact.SetOlItemFields(contactItem, filteredOlItem, fieldMappings, token);
                    break;

                default:
                    throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, typeof(T).Name));
            }
        }

        private async Task SaveOlItem<T>(INotifyIconPresenter viewModel, T olItem, CancellationToken token) where T : class
        {
            try
            {
                // A cancelled token skips the release; the cancellation branch then rewrites the
                // text from the last SyncedNumber.
                token.ThrowIfCancellationRequested();

                await ReleaseOlItem(olItem, token);

                // _counter is shared across saves, and Interlocked keeps concurrent increments
                // from being lost. With _counter at 4 and SubmittedNumber at 10, a successful save
                // formats the text with 5 and 10 and sets SyncedNumber to 5.
                Interlocked.Increment(ref _counter);

                viewModel.NotifyIconText = string.Format(ResourcesDecoder.Current, _counter, viewModel.SubmittedNumber);
            }
            catch (OperationCanceledException)
            {
                viewModel.NotifyIconText = string.Format(ResourcesDecoder.Current, viewModel.SyncedNumber, viewModel.SubmittedNumber);
            }
            catch (Exception)
            {
                // Any other failure, including the NotImplementedException from ReleaseOlItem for
                // other types, is swallowed and counted in WrongNumber without advancing _counter.
                viewModel.WrongNumber++;
            }
            finally
            {
                // SyncedNumber is copied from _counter on every path, so after a failure it keeps
                // the previous count.
                viewModel.SyncedNumber = _counter;
            }
        }

        private async Task ReleaseOlItem<T>(T olItem, CancellationToken token)
        {
            switch (olItem)
            {
                case AppointmentItem appointmentItem:
                    await OlAppointment.ReleaseSync(appointmentItem, token);
                    break;

                case ContactItem contactItem:
                    await OlContact.ReleaseSync(contactItem, token);
                    break;

                default:
                    throw new NotImplementedException(string.Format(ResourcesDecoder.NotImplemented, typeof(T).Name));
            }
        }

        #endregion Private Members
    }
}
