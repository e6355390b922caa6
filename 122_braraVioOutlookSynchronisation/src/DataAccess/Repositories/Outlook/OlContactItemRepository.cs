/*
 * Reads and writes Outlook contact items so they can be synchronised with database records,
 * following the same OlRepository template as the appointment repository. Its query and execute
 * methods can be called only through IOlContactItemRepository. QueryAsync reads the contacts
 * target folder without a filter, and QuerySingleAsync finds one contact by orgID and orgTable.
 * ExecuteAsync saves a batch while holding a semaphore, so only one save pass of an instance runs
 * at a time. Each record is matched to an existing contact by its EntryID, or a new contact is
 * created, and the item is passed to IOutlookRepository to map, save and count.
 */
using Castle.Windsor;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Cruds;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Folders;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.Managers.Transformers.Arrays;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Enums;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Exception = System.Exception;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    using BraraVio = braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
    internal class OlContactItemRepository : OlRepository, IOlContactItemRepository
    {
        /// <summary>
        /// Starts with one free slot, so a second SaveOlItems call on the same instance waits until
        /// the first call releases the slot in its finally block.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;

        public OlContactItemRepository(IWindsorContainer container, IOutlookRepository outlookRepository) : base(container, outlookRepository)
        {
            _semaphore = new SemaphoreSlim(initialCount: 1, maxCount: 2);
        }

        async Task<IEnumerable<object[]>> IOlContactItemRepository.QueryAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token)
        {
            // No filter is passed, so GetOlItems uses its null default and the filter handed to
            // GetTable is null.
            return await GetOlItems(fieldMappingsPair, token);
        }

        async Task<object[]> IOlContactItemRepository.QuerySingleAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, object orgId, object orgTable, CancellationToken token, bool isStartedSyncOnOutlook)
        {
            Folder targetFolder = OlFolderData.ContactsTarget;
            // Doubling single quotes keeps values such as A'B inside the literal as 'A''B'. A null
            // orgId or orgTable gives an empty literal.
            string filter = $"[orgID] = '{orgId?.ToString().Replace("'", "''")}' AND [orgTable] = '{orgTable?.ToString().Replace("'", "''")}'";
            // Returns null when no contact matches; otherwise returns the row built by
            // OlContact.MapItemToArray.
            return await GetOlItem(fieldMappingsPair.Value, targetFolder, filter, orgId, orgTable, isStartedSyncOnOutlook, token);
        }

        async Task IOlContactItemRepository.ExecuteAsync(
            IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems, 
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook)
        {
            await SaveOlItems(olItems, filteredItems, fieldMappings, viewModel, isStartedSyncOnOutlook);
        }

        /// <summary>
        /// Builds the contact table's columns: one per mapped field except constant mappings, Body
        /// and Email1Address, then four fixed trailing columns.
        /// </summary>
        protected override void AddColumns(Table table, string[,] fieldMappings)
        {
            int length = fieldMappings.GetLength(0);
            for (int i = 0; i < length; i++)
            {
                string field = fieldMappings[i, 0];
                string fieldMapping = fieldMappings[i, 1];
                // Mapping text that does not parse leaves queryType at the enum's default value,
                // because the TryParse result is ignored.
                Enum.TryParse(fieldMapping, out BraraVio.QueryType queryType);
                switch (queryType)
                {
                    case BraraVio.QueryType.Constant:
                        break;
                    case BraraVio.QueryType.Default:
                    case BraraVio.QueryType.ParserRequest:
                    default:
                        {
                            switch (field)
                            {
                                // Body and Email1Address are left out here because GetOlItems
                                // passes them to Read as exceptional fields instead.
                                case "Body":
                                case "Email1Address":
                                    break;
                                default:
                                    table.Columns.Add(field);
                                    break;
                            }
                            break;
                        }
                }
            }
            // orgId und orgTable sind Datenbankfelder
            table.Columns.Add("LastModificationTime");
            // EntryID must stay second to last, because TryFind and Get take the EntryID from
            // index Length - 2 of each row. With five mapped columns a row has nine entries, and
            // EntryID sits at index 7.
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }

        protected override async Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter = null)
        {
            // OlItemType.olContactItem is passed as the table contents argument, where the
            // appointment repository passes olUserItems.
            IOlRead olReadData = GetOlRead(OlFolderData.ContactsTarget, fieldMappingsPair, filter, OlItemType.olContactItem);
            IOlTransformArray<IEnumerable<object[]>> transformToObjects = _container.Resolve<IOlTransformArray<IEnumerable<object[]>>>();
            transformToObjects.OlReadData = olReadData;
            string[] exOlFields = new string[]
            {
                "Body",
                "Email1Address",
            };
            // true is passed as isContactCheck for the transform.
            return await _outlookRepository.Read(transformToObjects, exOlFields, token, true);
        }

        protected override async Task<object[]> GetOlItem(
            string[,] fieldMappings, Folder targetFolder, string filter, object orgId, object orgTable, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            // Find returns the first contact that matches the filter, or null.
            ContactItem contactItem = targetFolder.Items.Find(filter);
            if (contactItem == null) return null;

            List<object> objects = await OlContact.MapItemToArray(
                contactItem, fieldMappings, orgId, orgTable, isStartedSyncOnOutlook, token);
            return objects.ToArray();
        }

        protected override async Task SaveOlItems(IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems,
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook)
        {
            try
            {
                // The slot is taken before any Outlook work and is given back in the finally
                // block, whether the batch succeeds, fails or is cancelled. WaitAsync gets no
                // token, so a pending cancellation does not end the wait.
                await _semaphore.WaitAsync();
                var token = viewModel.CancellationTokenSource.Token;
                NameSpace nameSpace = Application.GetNamespace("MAPI");
                Folder targetFolder = OlFolderData.ContactsTarget;
                // The namespace and store id are captured once and used to open existing contacts
                // by EntryID.
                object storeId = targetFolder.StoreID;

                // Contacts are handled one after another on a thread-pool task. The token only
                // stops the task from starting if cancellation was already requested.
                await Task.Run(
                async () =>
                {
                    foreach (var contact in filteredItems)
                    {
                        // A record whose EntryID matches a row already read updates that contact.
                        // Otherwise a new contact is added to the target folder.
                        bool isExist = TryFind(olItems, contact, out var result);
                        var contactItem = isExist ?
                            // result wird für EntryID verwendet
                            await _outlookRepository.Get<ContactItem>(result, nameSpace, storeId) :
                            await _outlookRepository.Add<ContactItem>(targetFolder, OlItemType.olContactItem);
                        // Save maps the fields, releases the item, raises the shared counter and
                        // updates the tray text.
                        await _outlookRepository.Save<ContactItem>(contactItem, contact, fieldMappings, viewModel, isStartedSyncOnOutlook);
                        result = null;
                    }
                }, token);
            }
            catch (Exception) when (viewModel.CancellationTokenSource.Token.IsCancellationRequested)
            {
                // The catch filter catches any exception, including a cancellation, but only once
                // the token is cancelled. It rethrows it as an OperationCanceledException whose
                // message reports the submitted count and the shared saved count, for example 80
                // and 30. Failures without cancellation are not caught and propagate unchanged.
                string oceMessage = $"Von insgesamt {viewModel.SubmittedNumber} Datensätzen " +
                    $"wurden {_counter} geänderte Datensätze synchronisiert.";
                throw new OperationCanceledException(oceMessage, viewModel.CancellationTokenSource.Token);
            }
            finally
            {
                // Runs after success, failure or cancellation so that the next waiting batch can
                // proceed.
                _semaphore.Release();
            }
        }
    }
}
