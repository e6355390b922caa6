/*
 * Files items into database tables and synchronises contact and appointment items with those
 * tables, reporting progress and results to observers. OrgSynchronizationProc takes a batch of
 * observers and, inside one queued job, sends each to OrgProcessData when its data type is one of
 * the two synced types, or to Filing otherwise. OlSynchronizationProc runs a standalone download,
 * compare and save pass for one syncable on the same queue. Both sync paths build per-table
 * mapping arrays from the tables' import configuration through FindImportType and
 * FieldMappingsToArray, while Filing builds a value map with CollectFieldMappings. After their try
 * blocks, Filing and OrgProcessData post a final ArchivingStateChangedArgs to the observer through
 * the dispatcher and then raise ArchivingCompleted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;
using System.Xml.Linq;
using System.ComponentModel.Composition;
using braraVio.ePost.Contracts;
using braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.Contracts.Factories;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.Services.Modules;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.BraraVio;
using Microsoft.Practices.ServiceLocation;
using Database = braraVio.Interop.DbServer.Database;
using FieldMapping = braraVio.ePost.Filing.Models.Serialization.FieldMapping;
using Tables = braraVio.Interop.DbServer.Tables;
using Application = braraVio.Interop.Data.Application;
using SysEnum = braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System.SysEnum;
using ImportConfiguration = braraVio.ePost.Filing.Models.Serialization.ImportConfiguration;
using ImportType = braraVio.ePost.Filing.Models.Serialization.ImportType;
using OrgDbFieldEvalModesEnum = braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum;
using OrgDbFieldTypesEnum = braraVio.Interop.DbServer.OrgDbFieldTypesEnum;
using OrgDbNavEnum = braraVio.Interop.DbServer.OrgDbNavEnum;
using QueryType = braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio.QueryType;
using SysString = braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System.SysString;
using Table = braraVio.Interop.DbServer.Table;
using User = braraVio.Interop.DbServer.User;
using SyncingType = braraVio.Outlook.Synchronisation.Shared.Enums.Syncing.SyncingType;
using TableInfo = braraVio.ePost.Filing.Models.TableInfo;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Auxiliary;

namespace braraVio.ePost.Filing
{
    /// <summary>
    /// Exported for composition. The four [Import] properties below are supplied by the container
    /// and must be set before the processing paths run, because those paths read SessionProvider,
    /// DispatcherService and SettingsProvider.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "The class has an interface which infuses arguments to define a certain layer / complexity")]
    [Export]
    public sealed class FilingService : IDisposable
    {
        /// <summary>
        /// Logger keyed to the declaring type. The null-conditional only guards against
        /// GetCurrentMethod returning null.
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

        /// <summary>
        /// Work queue shared by both public procedures, created with an argument of 1. Each call
        /// enqueues its whole batch or pass as one job, so work from OrgSynchronizationProc and
        /// OlSynchronizationProc goes through this same queue. It is disposed in
        /// IDisposable.Dispose.
        /// </summary>
        private readonly ProducerConsumerQueue _queue = new ProducerConsumerQueue(1);
        /// <summary>
        /// Data types that take the synchronisation route in OrgSynchronizationProc instead of
        /// plain filing. The match is exact and case-sensitive, because List.Contains uses default
        /// string equality. GetSyncable and GetFieldMappings switch on the same two literals, so a
        /// new type has to be added in all three places.
        /// </summary>
        private readonly List<string> _dataTypes = new List<string> { "braraVio.Contact", "braraVio.Appointment" };
        /// <summary>
        /// Assigned only by OlSynchronizationProc. GetFieldMappings reads its Table to pick the
        /// single target table for non-Sync contact passes, so it is null until
        /// OlSynchronizationProc has run.
        /// </summary>
        private IOrgFeatureRepository _featureRepository;
        /// <summary>
        /// Assigned only by OlSynchronizationProc. GetFieldMappings reads its Table to pick the
        /// single target table for non-Sync appointment passes.
        /// </summary>
        private IOrgActivityRepository _activityRepository;

        /// <summary>
        /// Event which is raised when the archiving of a document has finished.
        /// </summary>
        public event EventHandler ArchivingCompleted;

        #region Services

        [Import]
        public StructuredTableProvider StructuredTableProvider { get; set; }

        /// <summary>
        /// Supplies the background session used for all database work, and in FocusOnRecord the
        /// interactive session and application window.
        /// </summary>
        [Import]
        public ISessionProvider SessionProvider { get; set; }

        /// <summary>
        /// Marshals observer notifications to the UI thread. The value InvokeAsync returns is never
        /// awaited, so a notification can run after the calling method has moved on.
        /// </summary>
        [Import]
        public IDispatcherService DispatcherService { get; set; }

        /// <summary>
        /// Its DeleteAfterArchiving flag is read after each filed or synced item.
        /// </summary>
        [Import]
        public ISettingsProvider SettingsProvider { get; set; }

        #endregion

        /// <summary>
        /// Processes a batch of observers as one queued job. The sequence is materialised once so
        /// it can be checked for emptiness, read for its last element and enumerated inside the job
        /// without re-running the caller's query. The last observer is the one whose record gets
        /// focused after a successful run, but only if it also implements IFocusable; otherwise
        /// last is null.
        /// </summary>
        public async Task OrgSynchronizationProc(Blueprint blueprint, IEnumerable<IFilingObserver> observers, ISyncingFactory syncingFactory)
        {
            IFilingObserver[] array = observers as IFilingObserver[] ?? observers.ToArray();
            // An empty batch returns without queuing anything, so no notification is sent and
            // ArchivingCompleted is not raised.
            if (array.Length == 0) return;

            Debug.WriteLine(array.First().GetHashCode());
            var last = array.LastOrDefault() as IFocusable;


            // EnqueueTask yields a task whose result is the task of the async lambda. Awaiting
            // twice waits for that inner task, so this method completes only after the batch has
            // been handled or an exception escapes the job.
            await await _queue.EnqueueTask(
                async () =>
                {
                    // Observers are processed one after another, and each synced observer's
                    // OrgProcessData is awaited before the next one starts.
                    foreach (IFilingObserver observer in array)
                    {
                        // vCard attachments are kept off the sync route even when their data type
                        // is a contact, so they fall through to Filing.
                        if (_dataTypes.Contains(observer.Fileable.DataType) && !(observer.Fileable is IOlVCardAttachment))
                        {
                            // When the database properties reject this data type, the observer
                            // gets a CompletedWithWarnings result carrying a user-facing message,
                            // and ArchivingCompleted is raised. The return then ends the whole
                            // job, so later observers in the batch are neither processed nor
                            // notified.
                            if (!SessionProvider.Application.Database.Properties.CheckGSOLS(observer.Fileable.DataType))
                            {
                                var args = new ArchivingStateChangedArgs
                                {
                                    State = ArchivingState.CompletedWithWarnings,
                                    ErrorsAndWarnings = { new Exception("braraVio Outlook Synchronisation kann nicht ausgeführt werden, während eine ältere Version des AddOns installiert ist.") }
                                };
                                
                                DispatcherService.InvokeAsync(() => observer.Notify(args));
                                OnArchivingCompleted(EventArgs.Empty);
                                return;

                            }

                            await OrgProcessData(observer, blueprint, last, syncingFactory);

                        }

                        else Filing(observer, blueprint, last);
                    }
                });
        }
             
        /// <summary>
        /// Runs one download, compare and save pass for a syncable that the caller created. The
        /// services and the view model come from the factory before the job is queued. The two
        /// repository fields are assigned here because GetFieldMappings, which is called inside the
        /// job, reads their Table for non-Sync passes. The job is enqueued with the view model's
        /// cancellation token.
        /// </summary>
        public async Task OlSynchronizationProc(ISyncingFactory syncingFactory, ISyncable syncable)
        {
            var stopWatch = Stopwatch.StartNew();
            var viewModel = syncingFactory.Instantiate<INotifyIconPresenter>();
            var downloadService = syncingFactory.Instantiate<ISyncDataDownload<ISyncable>>();
            var comparisionService = syncingFactory.Instantiate<ISyncDataComparison<ISyncable>>();
            var saveService = syncingFactory.Instantiate<ISyncDataSave<ISyncable>>();
            _featureRepository = syncingFactory.Instantiate<IOrgFeatureRepository>();
            _activityRepository = syncingFactory.Instantiate<IOrgActivityRepository>();
            

            await _queue
            .EnqueueTask(
                async () =>
                {
                    // The current user's name is passed to both Download and Save.
                    User currentUser = SessionProvider.BackgroundSession.Users.CurrentUser;
                    try
                    {
                        // Built inside the job, after the repository fields above have been
                        // assigned. Keys are table names and values are the five-column arrays
                        // from FieldMappingsToArray.
                        Dictionary<string, string[,]> fieldMappings = GetFieldMappings(syncable);
                        Debug.WriteLine($"firstStop = {stopWatch.ElapsedMilliseconds}");
                        await syncable.Download(downloadService, viewModel, fieldMappings, currentUser.Name);
                        Debug.WriteLine(
                            $"secondStop = {stopWatch.ElapsedMilliseconds}\nOlItems: {syncable.OlItems.Count()}\nRecords: {syncable.Records.Count()}");
                        (IEnumerable<object[]> records, IEnumerable<object[]> olItems) =
                            await syncable.Compare(comparisionService, viewModel, fieldMappings);
                        Debug.WriteLine(
                            $"thirdStop = {stopWatch.ElapsedMilliseconds}\nrecords: {records.Count()}\nolItems: {olItems.Count()}");
                        // With no Ol items, the submitted count is the number of downloaded
                        // records; otherwise it is the number of Ol items Compare returned. For
                        // example, 0 Ol items and 12 records give 12, while 5 Ol items of which
                        // Compare returns 2 give 2.
                        viewModel.SubmittedNumber = syncable.OlItems.Count() == 0 ? syncable.Records.Count() : olItems.Count();
                        // The synced counter is reset before Save, so it counts only this pass.
                        viewModel.SyncedNumber = 0;
                        await syncable.Save(saveService, records, olItems, fieldMappings, currentUser.Name, viewModel);
                        Debug.WriteLine($"fourthStop = {stopWatch.ElapsedMilliseconds}");
                        // Only Upload passes move the UI to a record; Download and Sync leave it
                        // unchanged.
                        FocusOnRecord(syncable, SessionProvider);
                    }

                    catch (Exception ex)
                    {
                        // The exception is logged and rethrown, so the queued task faults. No
                        // observer is notified and ArchivingCompleted is not raised on this path.
                        Log.Error(ex.Message, ex);
                        throw;
                    }
                    finally
                    {
                        // The stopwatch only feeds the Debug timings above.
                        stopWatch.Stop();
                    }
                }, viewModel.CancellationTokenSource.Token);
        }

        /// <summary>
        /// Files one item into the blueprint's table. It gathers values from the item through
        /// CollectFieldMappings, checks or creates the record depending on the cursor position,
        /// writes the values and reports a final state. Exceptions inside the try are caught and
        /// turned into a Failed result rather than propagated, and the method always ends by
        /// posting that result and raising ArchivingCompleted.
        /// </summary>
        private void Filing(IFilingObserver observer, Blueprint blueprint, IFocusable last)
        {
            IFilingObserver current = observer;
            Debug.WriteLine(observer.GetHashCode());
            // Shared with CollectFieldMappings, which appends query warnings to it before any
            // database work starts.
            var finalResult = new ArchivingStateChangedArgs();
            // Declared outside the try so the COMException handler can read LastSaveErrorField. It
            // stays null if the failure happens before the table is fetched.
            Table table = null;
            // Running is posted before any mapping or database work starts.
            DispatcherService.InvokeAsync(() => current.Notify(new ArchivingStateChangedArgs {State = ArchivingState.Running}));

            // The pool is disposed at the end of this block, after the final notification has been
            // queued and ArchivingCompleted has been raised.
            using (var comPool = new ComReleasePool())
            {
                try
                {
                    IDictionary<string, object> mapping = CollectFieldMappings(blueprint, observer.Fileable, finalResult);
                    Database session = SessionProvider.BackgroundSession;
                    Tables tables = comPool.Infuse(session.Tables);
                    table = comPool.Infuse(tables[blueprint.Table.Name]);

                    // In Parent position, the parent record identified by RecordOid must exist. A
                    // missing record throws InvalidOperationException, which the general catch
                    // turns into Failed.
                    if (blueprint.Table.Parent != null && blueprint.Position == CursorPosition.Parent)
                    {
                        Table parentTable = comPool.Infuse(tables[blueprint.Table.Parent.Name]);
                        bool found = parentTable.FindOid(blueprint.RecordOid);
                        if (!found)
                        {
                            string message =
                                $"Record with Oid {blueprint.RecordOid} in Table {blueprint.Table.Name} not found.";
                            Log.DebugFormat("InvalidOperationException will be thrown message: {0}", message);
                            throw new InvalidOperationException(message);
                        }
                    }

                    // In Direct position, the target record itself must be found. The write below
                    // then goes to the table without creating a record.
                    if (blueprint.Position == CursorPosition.Direct)
                    {
                        Table tableToCheck = comPool.Infuse(tables[blueprint.Table.Name]);
                        bool found = tableToCheck.FindOid(blueprint.RecordOid);
                        if (!found)
                        {
                            string message =
                                $"Record with Oid {blueprint.RecordOid} in Table {blueprint.Table.Name} not found.";
                            Log.DebugFormat("InvalidOperationException will be thrown message: {0}", message);
                            throw new InvalidOperationException(message);
                        }
                    }

                    WriteProcedureResult result;

                    // In Parent position, a new record is created, written once with false,
                    // inserted, written again with true and saved. Only the second WriteValues
                    // result is kept, so warnings from the first call are not copied into
                    // finalResult.
                    if (blueprint.Position == CursorPosition.Parent)
                    {
                        table.CreateRecord();
                        result = table.WriteValues(mapping, false);
                        table.Insert();
                        result = table.WriteValues(mapping, true);
                        table.Write();
                    }
                    else
                    {
                        result = table.WriteValues(mapping, true);
                        table.Write();
                    }

                    // The state depends only on the write warnings. Query warnings that
                    // CollectFieldMappings added earlier stay in ErrorsAndWarnings but do not
                    // change a Completed state; for example, two unanswered queries and no write
                    // warnings give Completed with two entries.
                    finalResult.ErrorsAndWarnings.AddRange(result.Warnings);
                    finalResult.State = result.Warnings.Any() ? ArchivingState.CompletedWithWarnings : ArchivingState.Completed;
                    finalResult.DestinationTable = table.Name;
                    finalResult.AssignedRecordOid = table.RecordOid;

                    // Deletion is reached only after a successful write, because any exception
                    // jumps past it. Dispatcher.Invoke runs the DeleteAsync call on the
                    // application dispatcher and blocks until that call returns.
                    if (SettingsProvider.DeleteAfterArchiving)
                    {
                        IFileable fileable = current.Fileable;
                        if(fileable is IDeletable deletable)
                            System.Windows.Application.Current.Dispatcher.Invoke(() => deletable.DeleteAsync());
                    }
                }
                catch (COMException e)
                {
                    // For an illegal field value, the message is enriched with the offending
                    // field's name and, when the field defines a save-check message, its evaluated
                    // text, giving for example "<COM message>: 'Name'. <check text>". Other COM
                    // errors are stored unchanged.
                    if (table != null && e.ErrorCode == (int)braraVio.Interop.DbServer.OrgDbErrorEnum.ORGDB_E_ILLEGALFIELDVALUE)
                    {
                        var errMessage = "";
                        if (table.LastSaveErrorField.SaveCheckErrorMessagePrq != null)
                            errMessage = table.LastSaveErrorField.SaveCheckErrorMessagePrq.Evaluate(OrgDbFieldEvalModesEnum.orgDbEvalNormal).ToString();
                        var fieldName = table.LastSaveErrorField.Name;
                        finalResult.ErrorsAndWarnings.Add(new Exception(e.Message + ": '" + fieldName + "'. " + errMessage));
                    }
                    else
                        finalResult.ErrorsAndWarnings.Add(e);
                    finalResult.State = ArchivingState.Failed;
                }
                catch (Exception e)
                {
                    finalResult.ErrorsAndWarnings.Add(e);
                    finalResult.State = ArchivingState.Failed;
                }

                    // Notify and the optional focus run later on the dispatcher. The focus command
                    // runs only for the batch's last observer, compared by reference, and only
                    // when that observer reports IsFiledSuccessfully.
                    DispatcherService.InvokeAsync(
                        () =>{
                            current.Notify(finalResult);
                            if (last != null && current == last && current.IsFiledSuccessfully)
                            {
                                FocusRecordCommand command = new FocusRecordCommand(last);
                                command.Execute(null);
                            }
                        }
                    );

                    // Raised once per filed item whatever the outcome, possibly before the
                    // dispatcher callback above has run.
                    OnArchivingCompleted(EventArgs.Empty);

            }
        }




        /// <summary>
        /// Builds a target-field-to-value map for one item from the import type whose DataType
        /// matches the item's, compared case-insensitively in the current culture. Query mappings
        /// read values from the item, Constant mappings are taken literally and Default mappings
        /// add nothing. Queries the item cannot answer are recorded as warnings in the passed args
        /// instead of failing the filing.
        /// </summary>
        private static IDictionary<string, object> CollectFieldMappings(Blueprint blueprint, IFileable element, ArchivingStateChangedArgs a)
        {
            var dic = new Dictionary<string, object>();
            ImportConfiguration importConfig = blueprint.Table.ImportConfig;
            ImportType importType = importConfig.ImportTypes.FirstOrDefault(x => string.Equals(x.DataType, element.DataType, StringComparison.CurrentCultureIgnoreCase));

            // Errors.ThrowNoImportConfiguration reports the missing import type. If that call
            // returns, the following check makes the method throw NullReferenceException.
            if (importType == null)
            {
                Errors.ThrowNoImportConfiguration(element.DataType);
            }

            if (importType == null)
            {
                throw new NullReferenceException("Import type must not be null.");
            }

            // BeginQuery and EndQuery bracket all queries on the item. An exception from any
            // mapping leaves the method before EndQuery is reached.
            element.BeginQuery();
            importType.FieldMappings.ForEach(
                x =>{
                    switch (x.QueryType)
                    {
                        case QueryType.Query:
                            bool responds = element.RespondsTo(x.Query);

                            // A value is added only when the item answers the query.
                            // Dictionary.Add throws ArgumentException if two mappings share a
                            // Target.
                            if (responds)
                            {
                                object queryResult = element.Query(x.Query);
                                dic.Add(x.Target, queryResult);
                            }
                            else
                            {
                                a.ErrorsAndWarnings.Add(new InvalidQueryException(element.DataType, x.Query));
                            }
        
                            break;
                        case QueryType.Constant:
                            int integer;

                            // Constants that parse as Int32 are stored as int and everything else
                            // as the raw string: "42" becomes 42, while "4.2" and "abc" stay
                            // strings.
                            if (Int32.TryParse(x.Query, out integer))
                                dic.Add(x.Target, integer);
                            else
                                dic.Add(x.Target, x.Query);
                            break;
                        // Default mappings contribute no entry to the map.
                        case QueryType.Default:
                            break;
                        default:
                            string message = $"QueryType {x.QueryType} is not supported, use 'Constant' or 'Default'.";
                            Log.DebugFormat("NotSupportedException will be thrown message: {0}", message);
                            throw new NotSupportedException(message);
                    }
                });
            element.EndQuery();
            return dic;
        }
        
        /// <summary>
        /// Synchronises one contact or appointment item against its table and reports the result.
        /// It resolves the table, builds the mapping array for that table, wraps the item in a
        /// syncable, and then either saves the Ol items directly or runs download, compare and
        /// save, depending on EnsureSyncingAllowed. Errors are caught and summarised into the view
        /// model's balloon text and the final result. The method then may delete the source item,
        /// and finally notifies the observer and raises ArchivingCompleted.
        /// </summary>
        private async Task OrgProcessData(IFilingObserver observer, Blueprint blueprint, IFocusable last, ISyncingFactory syncingFactory)
        {
            var stopWatch = Stopwatch.StartNew();
            var finalResult = new ArchivingStateChangedArgs();
            var current = observer;
            // olItemName and exMessage form the prefix of the balloon text for failures below.
            string olItemName = SysString.GetDataTypeName(current.Fileable.DataType);
            string exMessage = $"Die Synchronisation {olItemName} wurde abgebrochen.\r\n";
            // A table name carried by the item takes precedence over the blueprint's table.
            string tableName = current.Fileable.OrgTableName ?? blueprint.Table.Name;
            var viewModel = syncingFactory.Instantiate<INotifyIconPresenter>();

            // Fetched outside the try, so a failure here propagates to the queued job without
            // notifying the observer or raising ArchivingCompleted.
            Table table = SessionProvider.BackgroundSession.Tables[tableName];

            try
            {
                // The view model is reset before this pass uses its counters and cancellation
                // token.
                viewModel.Reset();

                // The blueprint's table info supplies the import configuration even when the item
                // named another table. Field types and lengths for the array are read from the
                // resolved table.
                ImportType importType = FindImportType(current.Fileable.DataType, blueprint.Table);
                string[,] fieldMappings = FieldMappingsToArray(importType.FieldMappings, table);
                // GetSyncable also loads the item's Ol items using the mapping array, and
                // EnsureSyncingAllowed reads those items next.
                ISyncable syncable = await GetSyncable(syncingFactory, current.Fileable, table, fieldMappings, viewModel.CancellationTokenSource.Token);

                var isSyncingAllowed = await EnsureSyncingAllowed(table, syncable, syncingFactory, viewModel.CancellationTokenSource.Token);
                var saveService = syncingFactory.Instantiate<ISyncDataSave<ISyncable>>();
                User currentUser = SessionProvider.BackgroundSession.Users.CurrentUser;

                // Running is posted only after the syncable is ready, so failures above reach the
                // catch blocks without a prior Running notification.
                DispatcherService.InvokeAsync(() => current.Notify(new ArchivingStateChangedArgs {State = ArchivingState.Running}));

                // Download, Compare and Save take mappings keyed by table name; here there is only
                // this one table.
                var fieldMappingsDictionary =
                    new Dictionary<string, string[,]> {{table.Name, fieldMappings}};
                Debug.WriteLine($"firstStop = {stopWatch.ElapsedMilliseconds}");
                // EnsureSyncingAllowed returns false when the first Ol item has no table name or
                // ID, or when the repository lookup yields false. In that case the Ol items are
                // saved directly and passed as both the records and the Ol items. True or null
                // runs the full download, compare and save.
                if (isSyncingAllowed.HasValue && !isSyncingAllowed.Value)
                {
                    viewModel.SubmittedNumber = syncable.OlItems.Count();
                    await syncable.Save(saveService, syncable.OlItems, syncable.OlItems,
                        fieldMappingsDictionary, currentUser.Name, viewModel);
                }
                else
                {
                    var downloadService = syncingFactory.Instantiate<ISyncDataDownload<ISyncable>>();
                    var comparisionService = syncingFactory.Instantiate<ISyncDataComparison<ISyncable>>();
                    await syncable.Download(downloadService, viewModel, fieldMappingsDictionary, currentUser.Name);
                    Debug.WriteLine(
                        $"secondStop = {stopWatch.ElapsedMilliseconds}\nOlItems: {syncable.OlItems.Count()}\nRecords: {syncable.Records.Count()}");
                    (IEnumerable<object[]> records, IEnumerable<object[]> olItems) =
                        await syncable.Compare(comparisionService, viewModel, fieldMappingsDictionary);
                    Debug.WriteLine(
                        $"thirdStop = {stopWatch.ElapsedMilliseconds}\nrecords: {records.Count()}\nolItems: {olItems.Count()}");
                    // The submitted count is the number of Ol items that Compare returned.
                    viewModel.SubmittedNumber = olItems.Count();
                    await syncable.Save(saveService, records, olItems,
                        fieldMappingsDictionary, currentUser.Name, viewModel);
                }

                Debug.WriteLine($"fourthStop = {stopWatch.ElapsedMilliseconds}");
                viewModel.IsBusy = false;
            }
            catch (COMException e)
            {
                // Same field-level enrichment as in Filing; here the message also becomes the
                // balloon text.
                if (table != null && e.ErrorCode == (int)braraVio.Interop.DbServer.OrgDbErrorEnum.ORGDB_E_ILLEGALFIELDVALUE)
                {
                    var errMessage = "";
                    if (table.LastSaveErrorField.SaveCheckErrorMessagePrq != null)
                        errMessage = table.LastSaveErrorField.SaveCheckErrorMessagePrq.Evaluate(OrgDbFieldEvalModesEnum.orgDbEvalNormal).ToString();
                    var fieldName = table.LastSaveErrorField.Name;
                    string message = e.Message + ": '" + fieldName + "'. " + errMessage;
                    finalResult.ErrorsAndWarnings.Add(new Exception(message));
                    viewModel.BalloonTipText = message;
                }
                else
                {
                    finalResult.ErrorsAndWarnings.Add(e);
                    viewModel.BalloonTipText = exMessage + e.Message;
                }

                finalResult.State = ArchivingState.Failed;

                // When some records failed, the balloon text instead combines the prefix, a
                // two-line summary and the error. For example, 10 submitted, 7 synced and 3 wrong
                // produce a summary naming 10 and 7 on the first line and 3 on the second.
                if (viewModel.WrongNumber > 0)
                {
                    string syncResultEx =
                        $"Von insgesamt {viewModel.SubmittedNumber} Datensätzen wurden {viewModel.SyncedNumber} geänderte Datensätze synchronisiert.";
                    string recordsSynchronizedError = $"\r\n{viewModel.WrongNumber} Datensätze konnten aufgrund von Fehlern nicht synchronisiert werden.";
                    syncResultEx = syncResultEx + recordsSynchronizedError + "\r\n";
                    viewModel.BalloonTipText = exMessage + syncResultEx + e.Message;
                }

                viewModel.IsBusy = false;
            }
            catch (Exception e)
            {
                // Cancellation still marks the result Failed and records the exception, but leaves
                // the balloon text unchanged.
                if (!(e is OperationCanceledException))
                {
                    string syncResultEx = "";
                    if (viewModel.WrongNumber > 0)
                    {
                        syncResultEx = $"Von insgesamt {viewModel.SubmittedNumber} Datensätzen wurden {viewModel.SyncedNumber} geänderte Datensätze synchronisiert.";
                        string recordsSynchronizedError = $"\r\n{viewModel.WrongNumber} Datensätze konnten aufgrund von Fehlern nicht synchronisiert werden.";
                        syncResultEx = syncResultEx + recordsSynchronizedError + "\r\n";
                    }

                    viewModel.BalloonTipText = exMessage + syncResultEx + e.Message;
                }

                viewModel.IsBusy = false;
                finalResult.ErrorsAndWarnings.Add(e);
                finalResult.State = ArchivingState.Failed;
            }

            // Only a result that did not fail is reclassified. On the success path this method
            // adds nothing to ErrorsAndWarnings, so that result becomes Completed.
            if (finalResult.State != ArchivingState.Failed)
                finalResult.State = finalResult.ErrorsAndWarnings.Any() ? ArchivingState.CompletedWithWarnings : ArchivingState.Completed;
            finalResult.DestinationTable = table?.Name;
            finalResult.AssignedRecordOid = table?.RecordOid;
            // Unlike Filing, deletion here is skipped on failure, and it awaits the DeleteAsync
            // task returned through Dispatcher.Invoke.
            if (SettingsProvider.DeleteAfterArchiving && finalResult.State != ArchivingState.Failed)
            {
                var fileable = observer.Fileable;
                if (fileable is IDeletable deletable)
                    await System.Windows.Application.Current.Dispatcher.Invoke(() => deletable.DeleteAsync());
            }

            // Same notification and last-item focus rule as in Filing.
            DispatcherService.InvokeAsync(
                () =>{
                    current.Notify(finalResult);
                    if (last != null && current == last && current.IsFiledSuccessfully)
                    {
                        FocusRecordCommand command = new FocusRecordCommand(last);
                        command.Execute(null);
                    }
                });

            // Raised once per synced item, however the try ended.
            OnArchivingCompleted(EventArgs.Empty);
        }

        /// <summary>
        /// Decides from the first Ol item whether it already points at a record. The last array
        /// element holds the table name and the third from last holds the record ID. A missing name
        /// or ID returns false, and a name that differs from the target table throws
        /// ArgumentException with a user-facing message. Otherwise the repository's Find result for
        /// that ID, with "ID" as the last argument, is returned. First throws
        /// InvalidOperationException when there are no Ol items.
        /// </summary>
        private static async Task<bool?> EnsureSyncingAllowed(Table table, ISyncable syncable, ISyncingFactory syncingFactory, CancellationToken token)
        {
            object[] olItem = syncable.OlItems.First();
            object orgTableName = olItem[olItem.Length - 1];
            object orgId = olItem[olItem.Length - 3];
            if (orgTableName == null || orgId == null)return false;
            // Equals(object, object) compares the table name string with the stored object, so a
            // stored value of another type never matches and leads to the throw.
            if (!Equals(table.Name, orgTableName))
            {
                throw new ArgumentException($"Sie möchten Daten in die Tabelle {table.Name} einfügen, aber diese Daten existieren bereits in der Tabelle {orgTableName}.");
            }

            var braraVioRepository = syncingFactory.Instantiate<IBraraVioRepository>();
            
            return await braraVioRepository.Find(table, orgId, token, "ID");
        }

        /// <summary>
        /// The handler is copied to a local first, so an unsubscribe on another thread cannot null
        /// it between the check and the call.
        /// </summary>
        private void OnArchivingCompleted(EventArgs e)
        {
            EventHandler handler = ArchivingCompleted;
            handler?.Invoke(this, e);
        }

        /// <summary>
        /// Loads the item's Ol items with the mapping array, then creates the syncable that matches
        /// its data type and copies the items onto it. For contacts and appointments, the matching
        /// repository is instantiated and given the target table before the syncable is created.
        /// The syncable is marked as started from the Ol side and as a Download pass. Any other
        /// data type throws NotImplementedException, after the Ol items have already been
        /// retrieved.
        /// </summary>
        private async Task<ISyncable> GetSyncable(ISyncingFactory factory, IFileable fileAble, Table table, string[,] fieldMappings, CancellationToken token)
        {
            await fileAble.RetrieveOlItems(fieldMappings, token);

            ISyncable syncable;
            switch (fileAble.DataType)
            {
                case "braraVio.Contact":
                    IOrgFeatureRepository featureRepository = factory.Instantiate<IOrgFeatureRepository>();
                    featureRepository.Table = table;
                    syncable = factory.Instantiate<IOlContactItem>();
                    break;
                case "braraVio.Appointment":
                    IOrgActivityRepository activityRepository = factory.Instantiate<IOrgActivityRepository>();
                    activityRepository.Table = table;
                    syncable = factory.Instantiate<IOlAppointmentItem>();
                    break;
                default:
                    throw new NotImplementedException(fileAble.DataType);
            }

            syncable.IsStartedSyncOnOutlook = true;
            syncable.OlItems = fileAble.OlItems;
            syncable.DataType = fileAble.DataType;
            syncable.SynchronizationType = SyncingType.Download;
            return syncable;
        }

        /// <summary>
        /// Builds mapping arrays keyed by table name for an OlSynchronizationProc pass. A Sync pass
        /// maps every table whose import configuration lists the data type. Any other pass maps
        /// only the table held by the feature repository for contacts or by the activity repository
        /// for appointments, both assigned in OlSynchronizationProc. The two cases test the type
        /// with opposite conditions but pick the same branches.
        /// </summary>
        private Dictionary<string, string[,]> GetFieldMappings(ISyncable syncable)
        {
            var fieldMappingsDictionary = new Dictionary<string, string[,]>();

            switch (syncable.DataType)
            {
                case "braraVio.Contact":
                    if (Equals(syncable.SynchronizationType, SyncingType.Sync))
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary);
                    }
                    else
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary, _featureRepository.Table.Name);
                    }

                    break;
                case "braraVio.Appointment":
                    if (!Equals(syncable.SynchronizationType, SyncingType.Sync))
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary, _activityRepository.Table.Name);
                    }
                    else
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary);
                    }

                    break;
                default:
                    throw new NotImplementedException(syncable.DataType);
            }

            return fieldMappingsDictionary;
        }

        /// <summary>
        /// Walks all tables of the background session. The collection yields objects, so
        /// TryGetTable drops entries that are not Table before checking their configuration.
        /// </summary>
        private void SetFieldMappings(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary)
        {
            Tables tables = SessionProvider.BackgroundSession.Tables;
            foreach (object parameter in tables)
            {
                Table table;
                
                if (TryGetTable(parameter, syncable.DataType, out table))
                {
                    AddPair(syncable, fieldMappingsDictionary, table);
                }

            }
        }

        /// <summary>
        /// Maps one named table of the background session, with no check of its import
        /// configuration.
        /// </summary>
        private void SetFieldMappings(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary,
          string tableName)
        {
            Table table = SessionProvider.BackgroundSession.Tables[tableName];
            AddPair(syncable, fieldMappingsDictionary, table);
        }

        /// <summary>
        /// Looks up the table's structured info by name, finds the import type for the data type
        /// there and stores its converted mappings under the table name. Dictionary.Add throws
        /// ArgumentException if the same table name is added twice.
        /// </summary>
        private void AddPair(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, Table table)
        {
            TableInfo tableInfo;
            this.StructuredTableProvider.TryFindTable(table.Name, out tableInfo);
            ImportType importType = FindImportType(syncable.DataType, tableInfo);
            string[,] convertedFieldMappings = FieldMappingsToArray(importType.FieldMappings, table);
            fieldMappingsDictionary.Add(table.Name, convertedFieldMappings);
        }

        /// <summary>
        /// Returns false with a null result for entries that are not Table and for tables whose
        /// configuration does not list the data type.
        /// </summary>
        private bool TryGetTable(object parameter, string dataType, out Table result)
        {
            result = null;

            var table = parameter as Table;
            if (table == null) return false;
            if (!CheckTable(table, dataType)) return false;

            result = table;
            return true;
        }

        /// <summary>
        /// A table qualifies when its ImportConfiguration property is present and any ImportType
        /// element anywhere in that XML has a DataType attribute equal to the data type, ignoring
        /// case ordinally rather than by the current-culture rule FindImportType uses. Tables
        /// without the property give false, and malformed XML makes XDocument.Parse throw.
        /// </summary>
        private bool CheckTable(Table table, string dataType)
        {
            bool isRightTable = false;

            if (table.Properties.TryReadProperty("ImportConfiguration", out string importConfiguration))
            {
                XDocument source = XDocument.Parse(importConfiguration);

                isRightTable = source.Descendants("ImportType")
                    .Attributes("DataType")
                    .Any(a => string.Equals(a.Value, dataType, StringComparison.OrdinalIgnoreCase));
            }

            return isRightTable;
        }

        /// <summary>
        /// Flattens the mappings into one row of five strings each: query, query type name, target
        /// field, target field type name and string length. Query and Constant rows read the target
        /// field from the table, and only string fields get a length; other field types get null.
        /// Default rows have no type and a length of "0". For example, a Query mapping to a string
        /// field of length 50 gives {query, name of Query, target, name of orgDbTpString, "50"}.
        /// </summary>
        private string[,] FieldMappingsToArray(List<FieldMapping> fieldMappings, Table table)
        {
            int nrOfFieldMappings = fieldMappings.Count;
            var convertedMappings = new string[nrOfFieldMappings, 5];

            for (int i = 0; i < nrOfFieldMappings; i++)
            {
                convertedMappings[i, 0] = fieldMappings[i].Query;
                QueryType queryType = fieldMappings[i].QueryType;
                convertedMappings[i, 1] = SysEnum.GetName<QueryType>(queryType);
                string target = fieldMappings[i].Target;
                convertedMappings[i, 2] = target;

                switch (queryType)
                {
                    case QueryType.Query:
                    case QueryType.Constant:
                        OrgDbFieldTypesEnum targetFieldType = table.Fields[target].Type;
                        convertedMappings[i, 3] = SysEnum.GetName(targetFieldType);
                        switch (targetFieldType)
                        {
                            case OrgDbFieldTypesEnum.orgDbTpString:
                                convertedMappings[i, 4] = table.Fields[target].StringLength.ToString();
                                break;
                            default:
                                convertedMappings[i, 4] = null;
                                break;
                        }

                        break;
                    case QueryType.Default:
                        convertedMappings[i, 3] = null;
                        convertedMappings[i, 4] = 0.ToString();
                        break;
                    default:
                        // Any other query type throws ArgumentException with an empty message.
                        throw new ArgumentException("", "queryType");
                }
            }

            return convertedMappings;
        }

        /// <summary>
        /// Returns the first import type in the table info whose DataType matches
        /// case-insensitively in the current culture. If none matches,
        /// Errors.ThrowNoImportConfiguration is called, and a NullReferenceException follows if
        /// that call returns.
        /// </summary>
        private ImportType FindImportType(string dataType, TableInfo tableInfo)
        {
            ImportConfiguration importConfiguration = tableInfo.ImportConfig;
            ImportType importType = importConfiguration.ImportTypes
                .FirstOrDefault(x => string.Equals(x.DataType, dataType, StringComparison.CurrentCultureIgnoreCase));

            if (importType == null)
            {
                Errors.ThrowNoImportConfiguration(dataType);
            }

            if (importType == null)
            {
                throw new NullReferenceException("Import type must not be null.");
            }

            return importType;
        }

        /// <summary>
        /// After an Upload pass, brings the first downloaded record into view; Download, Sync and
        /// other types do nothing. The record's last element holds the table name and the second
        /// from last holds its OID. Unlike the rest of the class, it uses the interactive Session
        /// rather than BackgroundSession, and it returns quietly when the OID is null or not found.
        /// </summary>
        private void FocusOnRecord(ISyncable syncable, ISessionProvider sessionProvider)
        {
            using (var comPool = new ComReleasePool())
            {
                switch (syncable.SynchronizationType)
                {
                    case (SyncingType.Upload):
                        // First throws when there are no records; inside OlSynchronizationProc
                        // that exception is logged and rethrown.
                        object[] syncableRecord = syncable.Records.First();
                        object tableName = syncableRecord[syncableRecord.Length - 1];
                        object oid = syncableRecord[syncableRecord.Length - 2];
                        Tables tables = comPool.Infuse(sessionProvider.Session.Tables);
                        Table table = comPool.Infuse(tables[tableName]);

                        // A null OID short-circuits to not found without calling FindOid.
                        bool found = oid != null && table.FindOid(oid.ToString(), OrgDbNavEnum.orgDbNavUpdateViews);
                        if (!found)
                        {
                            return;
                        }

                        sessionProvider.Application.ShowTable(table);
                        sessionProvider.Application.SetActiveWindow();
                        break;
                    case (SyncingType.Download):
                        break;
                    case (SyncingType.Sync):
                        break;
                    default:
                        return;
                }
            }
        }

        #region IDisposable

        /// <summary>
        /// Explicit implementation, so callers must dispose through IDisposable. Exceptions from
        /// the queue's Dispose are logged rather than rethrown.
        /// </summary>
        void IDisposable.Dispose()
        {
            try
            {
                _queue?.Dispose();
            }
            catch (Exception e)
            {
               Log.Error(e.Message, e);
            }
            
        }

        #endregion

    }
}
