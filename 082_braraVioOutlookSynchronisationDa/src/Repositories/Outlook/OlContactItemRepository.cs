/*
 * Reads, refreshes, writes and deletes Outlook contacts in the contacts target folder, following
 * the same flow as the appointment repository. The differences are the excluded fields and an
 * extra factory argument when mapping an item. Bulk reads build an IOlRead with the AddColumns
 * callback and let an array transformer turn the table into object-array rows. Saves match each
 * incoming row to an existing contact by the key in its second-to-last slot and add a new contact
 * when none matches. Only SaveOlItems takes the semaphore; the read, single-read and delete paths
 * run without it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal class OlContactItemRepository : OlBaseRepository,
        IOlContactItemRepository
    {
        /// <summary>
        /// Created with an initial count of one and a maximum of two. SaveOlItems waits on it and
        /// releases it in its finally block.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OlContactItemRepository(IInstanceFactory factory,
            IOutlookRepository outlookRepository) : base(factory, outlookRepository)
        {
            _semaphore = new SemaphoreSlim(1, 2);
        }

        /// <summary>
        /// No filter is passed, so GetOlItems reads with its default null filter.
        /// </summary>
        async Task<IEnumerable<object[]>> IOlContactItemRepository.QueryAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
            => await GetOlItems(fieldMappingsPair, token);

        async Task<object[]> IOlContactItemRepository.QuerySingleAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, object[] olItem, CancellationToken token)
            => await GetOlItem(fieldMappingsPair.Value, olItem, token);

        async Task IOlContactItemRepository.ExecuteAsync(IEnumerable<object[]> olItems,
            IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel)
        {
            await SaveOlItems(olItems, filteredItems, fieldMappings, viewModel);
        }

        /// <summary>
        /// Returns false when Find gives no contact for the row; otherwise deletes the contact
        /// through SafeDelete and returns true.
        /// </summary>
        async Task<bool> IOlContactItemRepository.ExecuteSingleDelete(
            object[] olItem, CancellationToken token)
        {
            var folder = _outlookRepository.OlFolderData.ContactsTarget;
            var outlookItem = await _outlookRepository.Find<ContactItem>(folder, olItem, token);

            if (outlookItem is null)
            {
                return false;
            }

            await _outlookRepository.SafeDelete<ContactItem>(outlookItem, token);
            return true;
        }

        /// <summary>
        /// Selects columns the same way as the appointment repository, except that Email1Address
        /// and Body are the fields left out of the table.
        /// </summary>
        protected override void AddColumns(Table table, string[,] fieldMappings)
        {
            for (int i = fieldMappings.GetLength(0), x = 0; x < i; x++)
            {
                string fieldOl = fieldMappings[x, 0];
                // An unparsable type name leaves syncType at the enum default, and the row is
                // treated as that value.
                Enum.TryParse<QueryType>(fieldMappings[x, 1], out var syncType);

                switch (syncType)
                {
                    case QueryType.Compare:
                    case QueryType.Select:
                        break;
                    case QueryType.Skip:
                        continue;
                }

                switch (fieldOl)
                {
                    // These two names match the excluded list in GetOlItems, so keep both lists in
                    // step when changing either.
                    case "Email1Address":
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
            // These fixed columns are appended after the mapped ones whatever the mappings hold,
            // even when fieldMappings has no rows.
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }

        protected override async Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter = null)
        {
            // The value passed as table contents here is OlItemType.olContactItem; GetOlRead
            // stores it unchanged in IOlRead.TableContents.
            var olRead = GetOlRead(_outlookRepository.OlFolderData.ContactsTarget, fieldMappingsPair, filter,
                OlItemType.olContactItem);
            var toArray = _factory.Create<IOlTransformArray<IEnumerable<object[]>>>();
            toArray.OlReadData = olRead;
            var excludedFieldOls = new[] { nameof(ContactItem.Body), nameof(ContactItem.Email1Address) };

            return await _outlookRepository.Read<IEnumerable<object[]>>(toArray, excludedFieldOls, token);
        }

        protected override async Task<object[]> GetOlItem(string[,] fieldMappings, object[] olItem, CancellationToken token)
        {
            var folder = _outlookRepository.OlFolderData.ContactsTarget;
            var outlookItem = await _outlookRepository.Find<ContactItem>(folder, olItem, token);

            if (outlookItem is null)
            {
                return null;
            }

            // The row must keep orgID third from the end and the value named dbOutlookID last. In
            // a row of length 6, these are indices 3 and 5.
            var orgID = olItem[olItem.Length - 3];
            var dbOutlookID = olItem[olItem.Length - 1];

            // Unlike the appointment mapping, this overload also receives the instance factory.
            var result = (await outlookItem.MapItemToArray(
                    fieldMappings,
                    orgID,
                    dbOutlookID,
                    _factory,
                    token
                    )).ToArray();

            return result;
        }

        protected override async Task SaveOlItems(
            IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems, string[,] fieldMappings, INotifyIconPresenter viewModel)
        {
            try
            {
                // The wait takes no token, so it cannot be cancelled while blocked. The token is
                // read only after the semaphore is held.
                await _semaphore.WaitAsync();
                var token = viewModel.CancellationTokenSource.Token;
                var contactsFolder = _outlookRepository.OlFolderData.ContactsTarget;
                var storeId = contactsFolder.StoreID;

                // The loop runs on the thread pool and handles contacts one at a time, in
                // filteredItems order. TryFind decides between updating the matched contact and
                // adding a new one.
                await Task.Run(async () =>
                {
                    foreach (var contact in filteredItems)
                    {
                        bool success = TryFind(olItems, contact, out var olItem);

                        ContactItem outlookItem = null;

                        if (success)
                        {
                            outlookItem = await _outlookRepository.Get<ContactItem>(olItem, storeId, token);
                        }
                        else
                        {
                            outlookItem = await _outlookRepository.Add<ContactItem>(contactsFolder, OlItemType.olContactItem, token);
                        }

                        // Save fills the item from the row whether it was fetched or newly added.
                        await _outlookRepository.Save(outlookItem, contact,
                            fieldMappings, viewModel);
                    }
                }, token);
            }
            catch (Exception) when (viewModel.CancellationTokenSource.Token.IsCancellationRequested)
            {
                // The exception filter catches only when cancellation was requested, including an
                // OperationCanceledException itself. It rethrows it as an
                // OperationCanceledException carrying the localized result with SubmittedNumber
                // and the shared Counter. Any other failure passes through untouched because the
                // filter is false.
                throw new OperationCanceledException(string.Format(
                    ResourcesDecoder.SynchronizationResult, viewModel.SubmittedNumber, _outlookRepository.Counter),
                    viewModel.CancellationTokenSource.Token);
            }
            finally
            {
                _semaphore.Release();
            }
        }
    }
}
