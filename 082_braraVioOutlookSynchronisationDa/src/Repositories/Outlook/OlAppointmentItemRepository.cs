/*
 * Reads, refreshes, writes and deletes Outlook appointments in the shared appointments target
 * folder, turning rows of object arrays into items and back. Bulk reads build an IOlRead through
 * the base class; its AddColumns callback lets the Outlook table pick up the mapped columns. The
 * IOlRead is then handed to an array transformer through the Outlook repository. Single reads and
 * deletes locate an item from a row. Saves match each incoming row to an existing item by the key
 * in its second-to-last slot, and add a new item when none matches. GetOlItems, GetOlItem and
 * SaveOlItems share one semaphore, so on a given instance they run one at a time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal class OlAppointmentItemRepository : OlBaseRepository,
        IOlAppointmentItemRepository
    {
        /// <summary>
        /// Created with one slot and a maximum of one, so it works as an async lock: each guarded
        /// method awaits it before touching Outlook and releases it in a finally block.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OlAppointmentItemRepository(IInstanceFactory factory,
            IOutlookRepository outlookRepository) : base(factory, outlookRepository)
        {
            _semaphore = new SemaphoreSlim(1, 1);
        }

        /// <summary>
        /// The filter string is passed unchanged to GetOlItems and from there into the IOlRead
        /// built by GetOlRead.
        /// </summary>
        async Task<IEnumerable<object[]>> IOlAppointmentItemRepository.QueryAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, string filter, CancellationToken token)
            => await GetOlItems(fieldMappingsPair, token, filter);

        async Task<object[]> IOlAppointmentItemRepository.QuerySingleAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, object[] olItem, CancellationToken token)
            => await GetOlItem(fieldMappingsPair.Value, olItem, token);

        async Task IOlAppointmentItemRepository.ExecuteAsync(IEnumerable<object[]> olItems,
            IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel)
        {
            await SaveOlItems(olItems, filteredItems, fieldMappings, viewModel);
        }

        /// <summary>
        /// Returns false without deleting when Find resolves no appointment for the row. Unlike the
        /// query and save paths, this method does not take the semaphore.
        /// </summary>
        async Task<bool> IOlAppointmentItemRepository.ExecuteSingleDelete(
            object[] olItem, CancellationToken token)
        {
            var folder = _outlookRepository.OlFolderData.AppointmentsTarget;
            var outlookItem = await _outlookRepository.Find<AppointmentItem>(folder, olItem, token);

            if (outlookItem is null)
            {
                return false;
            }

            await _outlookRepository.SafeDelete<AppointmentItem>(outlookItem, token);
            return true;
        }

        /// <summary>
        /// Called back through the IOlRead built by GetOlRead to choose the table's columns. Each
        /// row of fieldMappings holds the Outlook field name in column 0 and a QueryType name in
        /// column 1.
        /// </summary>
        protected override void AddColumns(Table table, string[,] fieldMappings)
        {
            for (int i = fieldMappings.GetLength(0), x = 0; x < i; x++)
            {
                string fieldOl = fieldMappings[x, 0];
                // When the text does not parse, TryParse leaves syncType at the enum's default
                // value, and the row is then handled as that value.
                Enum.TryParse<QueryType>(fieldMappings[x, 1], out var syncType);

                switch (syncType)
                {
                    case QueryType.Compare:
                    case QueryType.Select:
                        break;
                    // Skip rows add no column. Compare, Select and any other value go on to the
                    // name check below.
                    case QueryType.Skip:
                        continue;
                }

                switch (fieldOl)
                {
                    // These two fields are never added as table columns. GetOlItems passes the
                    // same two names as excluded when reading, so the two lists should change
                    // together.
                    case "RequiredAttendees":
                    case "Body":
                        continue;
                    default:
                        table.Columns.Add(fieldOl);
                        break;
                }
            }

            // Then we'll add fields on our own which we should
            // be looking for, anyway.
            table.Columns.Add("LastModificationTime");
            // The fixed columns always come after the mapped ones. For example, with Subject and
            // Start kept, the table ends up with six columns: Subject, Start,
            // LastModificationTime, orgID, EntryID, orgTable.
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }

        protected override async Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter)
        {
            // The wait uses the caller's token and sits before the try block, so a cancelled wait
            // throws without reaching the release in finally.
            await _semaphore.WaitAsync(token);
            try
            {
                // Appointments are read with OlTableContents.olUserItems as the table contents;
                // GetOlRead stores that value unchanged on the request.
                var olRead = GetOlRead(_outlookRepository.OlFolderData.AppointmentsTarget, fieldMappingsPair, filter,
                    OlTableContents.olUserItems);
                var toArray = _factory.Create<IOlTransformArray<IEnumerable<object[]>>>();
                toArray.OlReadData = olRead;
                var excludedFieldOls = new[] { nameof(AppointmentItem.Body), nameof(AppointmentItem.RequiredAttendees) };

                // Read drives the transformer, which holds the IOlRead built above, and returns
                // the resulting rows as object arrays.
                return await _outlookRepository.Read<IEnumerable<object[]>>(toArray, excludedFieldOls, token);
            }
            catch (OperationCanceledException)
            {
                // Each catch block rethrows the original exception unchanged. Only the finally
                // block affects the flow, releasing the semaphore on every exit once the wait has
                // succeeded.
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        protected override async Task<object[]> GetOlItem(string[,] fieldMappings, object[] olItem, CancellationToken token)
        {
            await _semaphore.WaitAsync(token);
            try
            {
                var folder = _outlookRepository.OlFolderData.AppointmentsTarget;
                // A null result from Find is passed back to the caller as null rather than raised
                // as an error.
                var outlookItem = await _outlookRepository.Find<AppointmentItem>(folder, olItem, token);

                if (outlookItem is null)
                {
                    return null;
                }

                // Positional contract: the incoming row keeps orgID third from the end and the
                // value named dbOutlookID last. For a row of length 8, these are indices 5 and 7.
                var orgID = olItem[olItem.Length - 3];
                var dbOutlookID = olItem[olItem.Length - 1];

                // Builds a fresh row from the live item using the same field mappings, carrying
                // the two values over from the incoming row.
                var result = (await outlookItem.MapItemToArray(
                    fieldMappings,
                    orgID,
                    dbOutlookID,
                    token)).ToArray();

                return result;
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (COMException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        protected override async Task SaveOlItems(IEnumerable<object[]> olItems,
            IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel)
        {
            // The token comes from the view model's CancellationTokenSource, so one cancel stops
            // the semaphore wait, the Task.Run start and the per-item Outlook calls.
            var token = viewModel.CancellationTokenSource.Token;
            await _semaphore.WaitAsync(token);
            try
            {
                // The store id is read once and reused for every Get in the loop.
                var appointmentsFolder = _outlookRepository.OlFolderData.AppointmentsTarget;
                var storeId = appointmentsFolder.StoreID;

                // The loop runs on a thread-pool thread and handles items one after another, in
                // the order of filteredItems.
                await Task.Run(async () =>
                {
                    foreach (var appointment in filteredItems)
                    {
                        // A row with null in its second-to-last slot, or with no matching row in
                        // olItems, gives false, so a new appointment is added instead of an
                        // existing one being updated.
                        bool success = TryFind(olItems, appointment, out var olItem);

                        AppointmentItem outlookItem = null;

                        if (success)
                        {
                            outlookItem = await _outlookRepository.Get<AppointmentItem>(olItem, storeId, token);
                        }
                        else
                        {
                            outlookItem = await _outlookRepository.Add<AppointmentItem>(appointmentsFolder, OlItemType.olAppointmentItem, token);
                        }

                        // Save receives both fetched and newly added items, so a new appointment
                        // gets its values from the row in this same step.
                        await _outlookRepository.Save(outlookItem, appointment,
                            fieldMappings, viewModel);
                    }
                }, token);
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (Exception)
            {
                // A failure after the user has cancelled becomes an OperationCanceledException.
                // Its message is the localized synchronisation result formatted with the view
                // model's SubmittedNumber and the shared Counter. Failures without cancellation
                // propagate unchanged.
                if (viewModel.CancellationTokenSource.Token.IsCancellationRequested)
                {
                    throw new OperationCanceledException(string.Format(
                            ResourcesDecoder.SynchronizationResult, viewModel.SubmittedNumber, _outlookRepository.Counter),
                        viewModel.CancellationTokenSource.Token);
                }
                else throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }
    }
}
