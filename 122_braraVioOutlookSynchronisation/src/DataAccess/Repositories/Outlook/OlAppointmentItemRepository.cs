/*
 * Reads and writes Outlook appointment items so they can be synchronised with database records,
 * using the shared OlRepository template. QueryAsync reads the appointments target folder through
 * an Outlook table that holds only selected columns. QuerySingleAsync looks up one appointment by
 * its orgID and orgTable properties, and ExecuteAsync saves a batch of records. The save path
 * matches each incoming record to an existing Outlook row by the EntryID held second to last in
 * each row. It then opens that item, or creates a new one, and hands it to the shared
 * IOutlookRepository, which maps the fields, saves the item and counts progress.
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
    internal class OlAppointmentItemRepository : OlRepository, IOlAppointmentItemRepository
    {
        public OlAppointmentItemRepository(IWindsorContainer container, IOutlookRepository outlookRepository) : base(container, outlookRepository)
        {
        }

        /// <summary>
        /// The caller's filter goes straight to the table read. The result comes from
        /// OutlookRepository.Read, which returns default (null) when the folder table has no rows.
        /// </summary>
        public async Task<IEnumerable<object[]>> QueryAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, string filter, CancellationToken token)
        {
            return await GetOlItems(fieldMappingsPair, token, filter);
        }

        public async Task<object[]> QuerySingleAsync(
            KeyValuePair<string, string[,]> fieldMappingsPair, object orgId, object orgTable, CancellationToken token, bool isStartedSyncOnOutlook)
        {
            Folder targetFolder = OlFolderData.AppointmentsTarget;
            // Single quotes in the values are doubled so they stay inside the quoted filter
            // literals. For orgId 42 and orgTable Projects the filter reads [orgID] = '42' AND
            // [orgTable] = 'Projects', and a null value gives an empty literal ''.
            string filter = $"[orgID] = '{orgId?.ToString().Replace("'", "''")}' AND [orgTable] = '{orgTable?.ToString().Replace("'", "''")}'";
            // Returns null when no appointment matches the filter.
            return await GetOlItem(fieldMappingsPair.Value, targetFolder, filter, orgId, orgTable, isStartedSyncOnOutlook, token);
        }

        public async Task ExecuteAsync(
            IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems,
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook)
        {
            await SaveOlItems(olItems, filteredItems, fieldMappings, viewModel, isStartedSyncOnOutlook);
        }

        /// <summary>
        /// Decides which columns the Outlook table reads: one per mapped field, leaving out
        /// constants and the fields read separately, followed by four fixed columns. Each
        /// fieldMappings row holds the Outlook field name in column 0 and a QueryType name in
        /// column 1.
        /// </summary>
        protected override void AddColumns(Table table, string[,] fieldMappings)
        {
            int length = fieldMappings.GetLength(0);
            for (int i = 0; i < length; i++)
            {
                string field = fieldMappings[i, 0];
                string fieldMapping = fieldMappings[i, 1];
                // The result of TryParse is not checked. Mapping text that is not a QueryType name
                // leaves queryType at the enum's default value, and the row is handled by
                // whichever case matches that value.
                Enum.TryParse(fieldMapping, out BraraVio.QueryType queryType);
                switch (queryType)
                {
                    // Constant mappings are not read from the table, so they get no column.
                    case BraraVio.QueryType.Constant:
                        break;
                    case BraraVio.QueryType.Default:
                    case BraraVio.QueryType.ParserRequest:
                    default:
                        {
                            switch (field)
                            {
                                // Body and RequiredAttendees are the same names that GetOlItems
                                // passes to Read as exceptional fields, so they are kept out of
                                // the table columns.
                                case "Body":
                                case "RequiredAttendees":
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
            // These fixed columns end every row in this order, which puts EntryID second to last.
            // TryFind and IOutlookRepository.Get read the EntryID from index Length - 2, so this
            // order must stay as it is. For example, three mapped columns give seven columns, with
            // EntryID at index 5.
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }
        
        protected override async Task<IEnumerable<object[]>> GetOlItems(
            KeyValuePair<string, string[,]> fieldMappingsPair, CancellationToken token, string filter)
        {
            // Appointments are read with olUserItems as the table contents, the caller's filter,
            // and this class's AddColumns as the column callback.
            IOlRead olReadData = GetOlRead(OlFolderData.AppointmentsTarget, fieldMappingsPair, filter, OlTableContents.olUserItems);
            IOlTransformArray<IEnumerable<object[]>> transformToObjects = _container.Resolve<IOlTransformArray<IEnumerable<object[]>>>();
            transformToObjects.OlReadData = olReadData;
            string[] exceptionalOlFieldNames = new string[]
            {
                "Body",
                "RequiredAttendees",
            };
            // false is passed as isContactCheck; the contact repository passes true.
            return await _outlookRepository.Read(transformToObjects, exceptionalOlFieldNames, token, false);
        }

        protected override async Task<object[]> GetOlItem(
            string[,] fieldMappings, Folder targetFolder, string filter, object orgId, object orgTable, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            // Items.Find returns the first item that matches the orgID/orgTable filter, or null
            // when none does.
            AppointmentItem appointmet = targetFolder.Items.Find(filter);
            if (appointmet == null) return null;

            // OlAppointment.MapItemToArray builds the row values from the found item using the
            // same field mappings.
            List<object> objects = await OlAppointment.MapItemToArray(
                appointmet, fieldMappings, orgId, orgTable, isStartedSyncOnOutlook, token);
            return objects.ToArray();
        }

        protected override async Task SaveOlItems(IEnumerable<object[]> olItems, IEnumerable<object[]> filteredItems,
            string[,] fieldMappings, INotifyIconPresenter viewModel, bool isStartedSyncOnOutlook)
        {
            try
            {
                // The view model's token is given to Task.Run and, through Save, to the
                // cancellation check made for each item.
                var token = viewModel.CancellationTokenSource.Token;
                NameSpace nameSpace = Application.GetNamespace("MAPI");
                Folder targetFolder = OlFolderData.AppointmentsTarget;
                // The MAPI namespace and the folder's StoreID are captured once and reused to open
                // each existing item by EntryID.
                object storeId = targetFolder.StoreID;

                // Records are processed one after another on a thread-pool task. The token only
                // stops the task from starting if cancellation was already requested; later checks
                // happen inside Save.
                await Task.Run(
                async () =>
                {
                    foreach (var appointment in filteredItems)
                    {
                        // A record whose EntryID matches a row already read from Outlook updates
                        // that item. A record with no EntryID, or with no match, becomes a new
                        // appointment in the target folder.
                        bool isExist = TryFind(olItems, appointment, out var result);
                        var appointmentItem = isExist ? 
                            // result wird für EntryID verwendet
                            await _outlookRepository.Get<AppointmentItem>(result, nameSpace, storeId) :
                            await _outlookRepository.Add<AppointmentItem>(targetFolder, OlItemType.olAppointmentItem);
                        // Save maps the record's fields onto the item, releases it and advances
                        // the shared counter.
                        await _outlookRepository.Save<AppointmentItem>(appointmentItem, appointment, fieldMappings, viewModel, isStartedSyncOnOutlook);
                        result = null;
                    }
                }, token);
            }
            catch (OperationCanceledException)
            {
                // A cancellation is passed on to the caller unchanged.
                throw;
            }
            catch (Exception ex)
            {
                // Any other failure after cancellation was requested becomes an
                // OperationCanceledException with a progress message. For 120 submitted and 45
                // saved, it reads "Von insgesamt 120 Datensätzen wurden 45 geänderte Datensätze
                // synchronisiert.". _counter is the shared static count of saved items and is not
                // limited to this batch.
                if (viewModel.CancellationTokenSource.Token.IsCancellationRequested)
                {
                    string oceMessage = $"Von insgesamt {viewModel.SubmittedNumber} Datensätzen " +
                        $"wurden {_counter} geänderte Datensätze synchronisiert.";
                    throw new OperationCanceledException(oceMessage, viewModel.CancellationTokenSource.Token);
                }
                throw ex;
            }
        }
    }
}
