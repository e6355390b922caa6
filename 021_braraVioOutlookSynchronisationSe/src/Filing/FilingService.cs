/*
 * Takes mail-client items handed over by filing observers and either writes them into a database
 * record or synchronises them with a table, then reports each outcome back to its observer.
 * OrgSynchronizationProc and OlSynchronizationProc both put their work on one queue, which is
 * created in the constructor and initialised with 1. Items whose data type is not in _dataTypes,
 * and vCard attachments, go through Filing, which builds field values from the table's import
 * configuration and writes a record. Contact and appointment items go through OrgProcessData,
 * which builds a syncable and runs reload, compare and save on it. _orgBaseRepository is shared
 * state: GetSyncable sets its Table and GetFieldMappings later reads that table's name.
 */
using Microsoft.Extensions.DependencyInjection;

using braraVio.Interop.DbServer;

using braraVio.Outlook.Synchronisation.API.Enums;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Queries;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Queues;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows;
using System.Xml.Linq;

namespace braraVio.Outlook.Synchronisation.Services.Filing
{
    /// <summary>
    /// Implements IDisposable so that the queue created in the constructor is disposed along with
    /// the service.
    /// </summary>
    public sealed class FilingService : IFilingService<SearchConfiguration, ImportConfiguration>, IDisposable
    {
        /// <summary>
        /// Data types that take the synchronisation path instead of plain filing. GetSyncable and
        /// GetFieldMappings switch on the same two strings and throw NotImplementedException for
        /// any other type, so a type listed here also needs a case in both switches.
        /// </summary>
        private readonly List<string> _dataTypes = new()
        {
            "braraVio.Contact",
            "braraVio.Appointment",
        };

        /// <summary>
        /// The single queue that both synchronisation entry points enqueue on. The constructor
        /// creates it and initialises it.
        /// </summary>
        private readonly IOrgProducerConsumerQueue _queue;
        private readonly IStructuredTableProvider<SearchConfiguration, ImportConfiguration> _structuredTableProvider;
        private readonly ISessionProvider _sessionProvider;
        private readonly IDispatcherService _dispatcherService;
        private readonly IAddInSettings _settingsProvider;
        private readonly IFocusRecordCommand _focusRecordCommand;
        private readonly IInstanceFactory _factory;
        /// <summary>
        /// Mutable and shared between calls. It is replaced at the start of OlSynchronizationProc
        /// and in OrgProcessData, GetSyncable assigns its Table, and GetFieldMappings reads
        /// Table.Name from it when the sync type is not DownloadUpload.
        /// </summary>
        private IBraraVioBaseRepository _orgBaseRepository;
        /// <summary>
        /// Raised once per processed observer by Filing and OrgProcessData, and once more when the
        /// GSOLS check fails. Handlers run on the queued worker, not on the dispatcher.
        /// </summary>
        public event EventHandler ArchivingCompleted;

        public FilingService(ISessionProvider sessionProvider, IDispatcherService dispatcherService, IStructuredTableProvider<SearchConfiguration, ImportConfiguration> structuredTableProvider, IAddInSettings addInSettings, IFocusRecordCommand focusRecordCommand, IInstanceFactory factory)
        {
            _sessionProvider = sessionProvider;
            _dispatcherService = dispatcherService;
            _structuredTableProvider = structuredTableProvider;
            _settingsProvider = addInSettings;
            _focusRecordCommand = focusRecordCommand;
            _factory = factory;
            // The queue comes from the factory and is initialised before any Enqueue call can
            // reach it.
            _queue = factory.Create<IOrgProducerConsumerQueue>();
            _queue.Init(1);
        }

        public async Task OrgSynchronizationProc(IBlueprint<SearchConfiguration, ImportConfiguration> blueprint, IEnumerable<IFilingObserver> observers)
        {
            // Materialises the sequence once, so it is not enumerated again inside the queued job.
            // An empty set returns without enqueueing anything.
            var observersArr = observers as IFilingObserver[] ?? observers.ToArray();
            if (observersArr.Length == 0) return;

            // The last observer, or null when it is not IFocusable. Filing and OrgProcessData
            // focus the record only when the observer they just handled is this object and reports
            // IsFiledSuccessfully.
            var last = observersArr.LastOrDefault() as IFocusable;

            // The queue hands back the task of the async job: it is awaited too, so the caller
            // (the filing step's "Speichervorgang abgeschlossen.") waits until every observer is done.
            await await _queue.EnqueueTask(async () =>
            {
                foreach (var observer in observersArr)
                {
                    // vCard attachments take the plain filing path even when their data type is
                    // one of the synchronised types.
                    if (_dataTypes.Contains(observer.Fileable.DataType) == false || observer.Fileable is IOlVCardAttachment)
                    {
                        await Filing(observer, blueprint, last);
                    }
                    // Do not change/edit code here => add new DataTypes here (and to _dataTypes).
                    else
                    {
                        // When CheckGSOLS reports false for the type, the observer receives a
                        // Warning carrying the InstalledGSOLS message. The return then leaves the
                        // whole queued job, so observers later in the array are not processed.
                        if (!_sessionProvider.Application.Database.Properties.CheckGSOLS(observer.Fileable.DataType))
                        {
                            var noGSOLSArgs = _factory.Create<IArchivingStateChangedArgs>();
                            noGSOLSArgs.State = ArchivingState.Warning;
                            var e = _factory.Create<IOrgException>();
                            e.Init(ResourcesDecoder.InstalledGSOLS);
                            noGSOLSArgs.ErrorsAndWarnings.Add(e);
                            _dispatcherService.InvokeAsync(() => observer.Notify(noGSOLSArgs));
                            OnArchivingCompleted(EventArgs.Empty);
                            return;
                        }
                        // InvokeAsync with an async lambda yields a dispatcher operation whose
                        // result is the inner task. The first await gets that task and the second
                        // waits for OrgProcessData to finish on the application dispatcher before
                        // the next observer starts.
                        await await Application.Current.Dispatcher.InvokeAsync(async () =>
                        {
                            await OrgProcessData(observer, blueprint, last);
                        });
                    }
                }
            });
        }

        /// <summary>
        /// Runs download, reload, compare and save for an already built syncable as one queued job.
        /// The view model's cancellation token is passed along with the job.
        /// </summary>
        public async Task OlSynchronizationProc(ISyncable syncable)
        {
            // The presenter and the four sync services are created before enqueueing, and the same
            // instances are used for every step of the job.
            var viewModel = _factory.Create<INotifyIconPresenter>();
            var downloadService = _factory.Create<ISyncDataDownload<ISyncable>>();
            var reloadService = _factory.Create<ISyncDataReload<ISyncable>>();
            var comparisionService = _factory.Create<ISyncDataComparison<ISyncable>>();
            var saveService = _factory.Create<ISyncDataSave<ISyncable>>();

            // A fresh repository is assigned here. GetFieldMappings reads its Table when the
            // syncable's type is not DownloadUpload.
            _orgBaseRepository = _factory.Create<IBraraVioBaseRepository>();

            await _queue.EnqueueTask(async () =>
            {
                var usr = _sessionProvider.BackgroundSession.Users.CurrentUser;

                try
                {
                    // Throws NotImplementedException for any data type other than contact or
                    // appointment.
                    var fieldMappings = GetFieldMappings(syncable);

                    await syncable.Download(downloadService, viewModel, fieldMappings, usr.Name);

                    await syncable.Reload(reloadService, viewModel, fieldMappings);

                    var (submitted, synced) = await syncable.Compare(comparisionService, viewModel, fieldMappings);
                    // With no mail-client items, the submitted count is the number of records.
                    // Otherwise it is the number of synced entries. For example, 0 items and 7
                    // records gives 7, while 3 items with 2 synced entries gives 2.
                    viewModel.SubmittedNumber = syncable.OlItems.Count() == 0 ? syncable.Records.Count() : synced.Count();
                    viewModel.SyncedNumber = 0;
                    await syncable.Save(saveService, submitted, synced, fieldMappings, usr.Name, viewModel);

                    // Only an Upload sync moves the focus; FocusOnRecord returns at once for every
                    // other sync type.
                    FocusOnRecord(syncable, _sessionProvider);
                }
                catch (Exception)
                {
                    throw;
                }
            }, viewModel.CancellationTokenSource.Token);
        }

        /// <summary>
        /// Files one observer's item into a record. It sends Busy, writes the values, sends the
        /// final state, and then raises ArchivingCompleted.
        /// </summary>
        private async Task Filing(IFilingObserver observer, IBlueprint<SearchConfiguration, ImportConfiguration> blueprint, IFocusable last)
        {
            var current = observer;
            var finalResult = _factory.Create<IArchivingStateChangedArgs>();

            // The notification call is not awaited, so the Busy state is queued on the dispatcher
            // while the write goes ahead.
            _dispatcherService.InvokeAsync(() =>
            {
                var args = _factory.Create<IArchivingStateChangedArgs>();
                args.State = ArchivingState.Busy;
                current.Notify(args);
            });

            // The table objects are obtained through pool.Infuse, and the pool is disposed at the
            // end of this using block, before the final notification is sent.
            using (var pool = _factory.Create<IComReleasePool>())
            {
                var db = _sessionProvider.BackgroundSession;
                var tables = pool.Infuse(db.Tables);
                var table = pool.Infuse(tables[blueprint.Table.Name]);

                var orgEx = _factory.Create<IOrgException>();

                try
                {
                    // Query failures are added straight to finalResult as entries; only
                    // configuration or query exceptions abort the write.
                    var fieldMappings = await CollectFieldMappings(blueprint, observer.Fileable, finalResult);
                    // For OnRootLevelBase with a parent table, RecordOid must exist in the parent.
                    // For OnRootLevel, it must exist in the target table itself. A missing record
                    // throws, the general catch handles it, and the state becomes Error.
                    if (blueprint.Table.Parent != null && blueprint.Position == CursorPosition.OnRootLevelBase)
                    {
                        var parent = pool.Infuse(tables[blueprint.Table.Parent.Name]);

                        if (!parent.FindOid(blueprint.RecordOid))
                        {
                            throw new InvalidOperationException($"Record with Oid {blueprint.RecordOid} in Table {blueprint.Table.Name} not found.");
                        }
                    }
                    else if (blueprint.Position == CursorPosition.OnRootLevel)
                    {
                        var record = pool.Infuse(tables[blueprint.Table.Name]);

                        if (!record.FindOid(blueprint.RecordOid))
                        {
                            throw new InvalidOperationException($"Record with Oid {blueprint.RecordOid} in Table {blueprint.Table.Name} not found.");
                        }
                    }

                    var result = _factory.Create<IWriteProcedureResult>();
                    // OnRootLevelBase creates and inserts a new record: values are written, the
                    // record is inserted, values are written again with the extra true argument,
                    // and then it is saved. Any other position writes into the current record and
                    // saves it. In the insert branch, result keeps the warnings of the second
                    // write.
                    if (blueprint.Position == CursorPosition.OnRootLevelBase)
                    {
                        table.CreateRecord(_factory);
                        result.Warnings = table.WriteValues(fieldMappings, _factory);
                        table.Insert();
                        result.Warnings = table.WriteValues(fieldMappings, _factory, true);
                        table.Write();
                    }
                    else
                    {
                        result.Warnings = table.WriteValues(fieldMappings, _factory, true);
                        table.Write();
                    }
                    // The state comes from the write warnings alone. Entries that
                    // CollectFieldMappings added earlier stay in the list without changing the
                    // state.
                    finalResult.ErrorsAndWarnings.AddRange(result.Warnings);
                    finalResult.State = result.Warnings.Any() ? ArchivingState.Warning : ArchivingState.Successful;
                    finalResult.DestinationTable = table.Name;
                    finalResult.AssignedRecordOid = table.RecordOid;

                    // Deletion sits inside the try after a successful write, so an item is deleted
                    // only when filing ended in Successful or Warning.
                    if (_settingsProvider.DeleteAfterArchiving)
                    {
                        var fileable = current.Fileable;

                        if (fileable is IDeletable deletable)
                        {
                            await Application.Current.Dispatcher.InvokeAsync(async () =>
                            {
                                await deletable.DeleteAsync();
                            });
                        }
                    }
                }
                catch (COMException ex)
                {
                    // For an illegal field value, the message names the failing field and appends
                    // the evaluated check text when there is one. The result looks like "<COM
                    // message>: 'Name'. <check text>".
                    if (table != null && ex.ErrorCode == (int)OrgDbErrorEnum.ORGDB_E_ILLEGALFIELDVALUE)
                    {
                        var failedFieldPrq = string.Empty;
                        if (table.LastSaveErrorField.SaveCheckErrorMessagePrq != null)
                        {
                            failedFieldPrq = table.LastSaveErrorField.SaveCheckErrorMessagePrq.Evaluate().ToString();
                        }
                        var failedFieldName = table.LastSaveErrorField.Name;

                        orgEx.Init($"{ex.Message}: '{failedFieldName}'. {failedFieldPrq}");
                        finalResult.ErrorsAndWarnings.Add(orgEx);
                    }
                    else
                    {
                        orgEx.Init(ex.Message);
                        finalResult.ErrorsAndWarnings.Add(orgEx);
                    }

                    finalResult.State = ArchivingState.Error;
                }
                catch (Exception ex)
                {
                    orgEx.Init(ex.Message);
                    finalResult.ErrorsAndWarnings.Add(orgEx);
                    finalResult.State = ArchivingState.Error;
                }
            }

            // This runs after the pool is disposed. The notification is queued without awaiting
            // it, and focusing happens in the same dispatcher call right after it.
            _dispatcherService.InvokeAsync(() =>
            {
                current.Notify(finalResult);

                if (last != null && current == last && current.IsFiledSuccessfully)
                {
                    _focusRecordCommand.FocusableObject = last;
                    _focusRecordCommand.Execute(null);
                }
            });

            OnArchivingCompleted(EventArgs.Empty);
        }

        /// <summary>
        /// Data types are compared case-insensitively in the current culture. In strict mode the
        /// candidate also needs a non-empty FileType equal to the element's. With the flag false,
        /// any candidate with a matching data type passes. For example, a candidate with an empty
        /// FileType passes only the second pass.
        /// </summary>
        private static bool Matches(ImportType candidate, string dataType, string fileType, bool requireFileTypeMatch)
        {
            if (string.Equals(candidate.DataType, dataType, StringComparison.CurrentCultureIgnoreCase) == false)
                return false;

            // Fallback: allow first match ignoring FileType
            return requireFileTypeMatch == false || ((string.IsNullOrEmpty(candidate.FileType) == false) && string.Equals(candidate.FileType, fileType, StringComparison.CurrentCultureIgnoreCase));
        }

        /// <summary>
        /// Builds a map from target field to value for one element. It picks the import type in two
        /// passes, runs the element's queries between BeginQuery and EndQuery, and adds invalid
        /// queries to the given args.
        /// </summary>
        private async Task<IDictionary<string, object>> CollectFieldMappings(IBlueprint<SearchConfiguration, ImportConfiguration> blueprint, IFileable element, IArchivingStateChangedArgs a)
        {
            var dic = new Dictionary<string, object>();
            var config = blueprint.Table.ImportConfig;
            ImportType importType = null;

            // Try strict match first
            foreach (var requireFileTypeMatch in new[] { true, false })
            {
                // The first pass demands a FileType match and the second drops it, so a candidate
                // with a matching FileType wins over an earlier one with only a matching data
                // type.
                importType = config.ImportTypes.FirstOrDefault(c => Matches(c, element.DataType, element.FileType, requireFileTypeMatch));
                if (importType != null)
                    break;
            }

            if (importType == null)
                SysString.ThrowNoImportConfiguration(element.DataType);

            // If the preceding call returns without throwing, this throw stops the method before
            // importType is used.
            if (importType == null)
                throw new NullReferenceException("Import type must not be null.");

            // All tasks returned by BeginQuery must finish before any query runs. EndQuery at the
            // end is reached only when the loop completes without an exception.
            await Task.WhenAll(element.BeginQuery(importType));

            foreach (var fieldMapping in importType.FieldMappings)
            {
                // Dictionary.Add throws ArgumentException if two mappings share a Target. Function
                // mappings add no value at all.
                switch (fieldMapping.QueryType)
                {
                    case QueryType.Default:
                        if (element.RespondsTo(fieldMapping.Query))
                        {
                            var result = await element.Query(fieldMapping.Query);
                            // A query may hand back a Task<object>. That task is awaited so the
                            // stored value is its result and not the task itself.
                            if (result is Task<object> taskResult)
                            {
                                result = await taskResult;
                            }
                            dic.Add(fieldMapping.Target, result);
                        }
                        else
                        {
                            var err = _factory.Create<IInvalidQueryException>();
                            err.Init($"Element of type {element.DataType} does not respond to query '{fieldMapping.Query}'.", element.DataType, fieldMapping.Query);
                            a.ErrorsAndWarnings.Add(err);
                        }
                        break;
                    case QueryType.Constant:
                        // A constant that parses as an int is stored as an int and anything else
                        // as the raw string. For example, "42" becomes 42, while "4.2" stays
                        // "4.2".
                        if (int.TryParse(fieldMapping.Query, out var result1))
                        {
                            dic.Add(fieldMapping.Target, result1);
                        }
                        else
                        {
                            dic.Add(fieldMapping.Target, fieldMapping.Query);
                        }
                        break;
                    case QueryType.Function:
                        break;
                    default:
                        throw new NotSupportedException($"QueryType {fieldMapping.QueryType} is not supported, use 'Constant' or 'Default'.");
                }
            }

            element.EndQuery();
            return dic;
        }

        /// <summary>
        /// Synchronises one contact or appointment item with its table through a syncable. It
        /// reports the result to the observer, can delete the item, and raises ArchivingCompleted.
        /// Errors inside the try become an Error state and balloon text instead of exceptions.
        /// </summary>
        private async Task OrgProcessData(IFilingObserver observer, IBlueprint<SearchConfiguration, ImportConfiguration> blueprint, IFocusable last)
        {
            var finalResult = _factory.Create<IArchivingStateChangedArgs>();
            var current = observer;
            var exDataType = SysString.GetDataTypeName(current.Fileable.DataType);
            // A prefix naming the readable data type. Both catch blocks put it in front of the
            // balloon text.
            var exMessage = String.Format(ResourcesDecoder.SynchronizationAborted, exDataType);
            // The fileable's own table name takes precedence over the blueprint table.
            var fileableOrgTableName = current.Fileable.OrgTableName ?? blueprint.Table.Name;
            var viewModel = _factory.Create<INotifyIconPresenter>();
            // This lookup is outside the try. If it fails, the exception leaves this method and
            // faults the queued job in OrgSynchronizationProc.
            var table = _sessionProvider.BackgroundSession.Tables[fileableOrgTableName];
            var orgEx = _factory.Create<IOrgException>();

            try
            {
                viewModel.Reset();
                // The import type comes from the blueprint table's configuration, but its targets
                // are checked against the fields of the table chosen above, which can be a
                // different table.
                var importType = FindImportType(current.Fileable.DataType, blueprint.Table);
                var fieldMappings = FieldMappingsToArray(importType.FieldMappings, table);

                _orgBaseRepository = _factory.Create<IBraraVioBaseRepository>();

                // Loads the item's mail-client data, sets the repository's Table, and returns a
                // Download syncable for the data type.
                var syncable = await GetSyncable(current.Fileable, table, fieldMappings, viewModel.CancellationTokenSource.Token);

                // Throws ArgumentException when the first item names another table. The general
                // catch turns that into an Error state.
                EnsureSyncingAllowed(table, syncable);

                var reloadService = _factory.Create<ISyncDataReload<ISyncable>>();
                var comparisionService = _factory.Create<ISyncDataComparison<ISyncable>>();
                var saveService = _factory.Create<ISyncDataSave<ISyncable>>();
                var usr = _sessionProvider.BackgroundSession.Users.CurrentUser;

                _dispatcherService.InvokeAsync(() =>
                {
                    var ab = _factory.Create<IArchivingStateChangedArgs>();
                    ab.State = ArchivingState.Busy;
                    current.Notify(ab);
                });

                // Holds one entry keyed by the resolved table name, in the dictionary shape that
                // reload, compare and save expect.
                var fieldMappingsDictionary = new Dictionary<string, string[,]>() { { table.Name, fieldMappings } };

                await syncable.Reload(reloadService, viewModel, fieldMappingsDictionary);

                var (submitted, synced) = await syncable.Compare(comparisionService, viewModel, fieldMappingsDictionary);
                viewModel.SubmittedNumber = synced.Count();
                await syncable.Save(saveService, submitted, synced, fieldMappingsDictionary, usr.Name, viewModel);

                viewModel.IsBusy = false;
            }
            catch (COMException ex)
            {
                if (table != null && ex.ErrorCode == (int)OrgDbErrorEnum.ORGDB_E_ILLEGALFIELDVALUE)
                {
                    var failedFieldPrq = string.Empty;
                    if (table.LastSaveErrorField.SaveCheckErrorMessagePrq != null)
                    {
                        failedFieldPrq = table.LastSaveErrorField.SaveCheckErrorMessagePrq.Evaluate().ToString();
                    }
                    var failedFieldName = table.LastSaveErrorField.Name;

                    var errorMessage = $"{ex.Message}: '{failedFieldName}'. {failedFieldPrq}";
                    var orgIEx = _factory.Create<IInvalidQueryException>();
                    orgIEx.Init(errorMessage, null, null);
                    finalResult.ErrorsAndWarnings.Add(orgIEx);

                    viewModel.BalloonTipText = $"{errorMessage}";
                }
                else
                {
                    orgEx.Init(ex.Message);
                    finalResult.ErrorsAndWarnings.Add(orgEx);
                    viewModel.BalloonTipText = exMessage + ex.Message;
                }
                finalResult.State = ArchivingState.Error;
                // When some records failed, the balloon also shows the submitted and synced counts
                // and the failed count, followed by the exception message.
                if (viewModel.WrongNumber > 0)
                {
                    var exSynchronized = String.Format(ResourcesDecoder.SynchronizationResult, viewModel.SubmittedNumber, viewModel.SyncedNumber);
                    var exSynchronizedWithErrorsMsg = $"{String.Format(ResourcesDecoder.RecordsSynchronizedError, viewModel.WrongNumber)}\r\n";
                    exSynchronized = $"{exSynchronized}{exSynchronizedWithErrorsMsg}";
                    viewModel.BalloonTipText = exMessage + exSynchronized + ex.Message;
                }

                viewModel.IsBusy = false;
            }
            catch (Exception ex)
            {
                // A cancellation sets no balloon text, but it is still recorded as an Error with
                // the exception message.
                if (!(ex is OperationCanceledException))
                {
                    var exSynchronized = string.Empty;
                    if (viewModel.WrongNumber > 0)
                    {
                        exSynchronized = String.Format(ResourcesDecoder.SynchronizationResult, viewModel.SubmittedNumber, viewModel.SyncedNumber);
                        var exSynchronizedWithErrorsMsg = $"{String.Format(ResourcesDecoder.RecordsSynchronizedError, viewModel.WrongNumber)}\r\n";
                        exSynchronized = $"{exSynchronized}{exSynchronizedWithErrorsMsg}";
                    }

                    viewModel.BalloonTipText = exMessage + exSynchronized + ex.Message;
                }
                viewModel.IsBusy = false;
                orgEx.Init(ex.Message);
                finalResult.ErrorsAndWarnings.Add(orgEx);
                finalResult.State = ArchivingState.Error;
            }

            // Unless an error was caught, the state is recomputed from the collected messages: any
            // message gives Warning, none gives Successful.
            if (finalResult.State != ArchivingState.Error)
                finalResult.State = finalResult.ErrorsAndWarnings.Any() ? ArchivingState.Warning : ArchivingState.Successful;
            finalResult.DestinationTable = table?.Name;
            finalResult.AssignedRecordOid = table?.RecordOid;

            // Deletion after archiving runs on this path only when synchronisation did not fail.
            if (_settingsProvider.DeleteAfterArchiving && finalResult.State != ArchivingState.Error)
            {
                var fileable = observer.Fileable;

                if (fileable is IDeletable deletable)
                {
                    await Application.Current.Dispatcher.InvokeAsync(async () =>
                    {
                        await deletable.DeleteAsync();
                    });
                }
            }

            // Focus moves to the record only when this is the last focusable observer and it
            // reports success.
            _dispatcherService.InvokeAsync(() =>
            {
                current.Notify(finalResult);

                if (last != null && current == last && current.IsFiledSuccessfully)
                {
                    _focusRecordCommand.FocusableObject = last;
                    _focusRecordCommand.Execute(null);
                }
            });

            OnArchivingCompleted(EventArgs.Empty);
        }

        /// <summary>
        /// The first item's last element is read as a table name. If both that element and the
        /// third-from-last are non-null, the name must equal the resolved table name. For example,
        /// a 5-element item compares index 4 and checks index 2. When the method returns, it always
        /// returns true. First() throws when there are no items.
        /// </summary>
        private static bool EnsureSyncingAllowed(Table table, ISyncable syncable)
        {
            var firstItem = syncable.OlItems.First();
            var tableName = firstItem[firstItem.Length - 1];

            if (firstItem[firstItem.Length - 3] != null && tableName != null && object.Equals(table.Name, tableName) == false)
            {
                throw new ArgumentException(String.Format(ResourcesDecoder.CheckTable, table.Name, tableName));
            }

            return true;
        }

        private void OnArchivingCompleted(EventArgs e)
        {
            ArchivingCompleted?.Invoke(this, e);
        }

        /// <summary>
        /// Items are retrieved with the mappings and the token before the type is checked, so an
        /// unsupported type fails only after retrieval. "Task" falls through to the default throw.
        /// </summary>
        private async Task<ISyncable> GetSyncable(IFileable fileAble, Table table, string[,] fieldMappings, System.Threading.CancellationToken token)
        {
            await fileAble.RetrieveOlItems(fieldMappings, token);

            ISyncable syncable;
            switch (fileAble.DataType)
            {
                case "braraVio.Contact":
                    _orgBaseRepository.Table = table;
                    syncable = _factory.Create<IOlContactItem>();
                    break;
                case "braraVio.Appointment":
                    _orgBaseRepository.Table = table;
                    syncable = _factory.Create<IOlAppointmentItem>();
                    break;
                case "Task":
                default:
                    throw new NotImplementedException(fileAble.DataType);
            }

            syncable.OlItems = fileAble.OlItems;
            syncable.DataType = fileAble.DataType;
            // Every syncable built here is a Download sync.
            syncable.SynchronizationType = SyncingType.Download;
            return syncable;
        }

        /// <summary>
        /// A DownloadUpload sync scans all tables of the background session for mappings. Any other
        /// sync type uses only the repository's current table, which must already be set.
        /// </summary>
        private Dictionary<string, string[,]> GetFieldMappings(ISyncable syncable)
        {
            var fieldMappingsDictionary = new Dictionary<string, string[,]>();

            switch (syncable.DataType)
            {
                case "braraVio.Contact":
                case "braraVio.Appointment":
                    if (object.Equals(syncable.SynchronizationType, SyncingType.DownloadUpload))
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary);
                    }
                    else
                    {
                        SetFieldMappings(syncable, fieldMappingsDictionary, _orgBaseRepository.Table.Name);
                    }
                    break;
                case "Task":
                default:
                    throw new NotImplementedException(syncable.DataType);
            }

            return fieldMappingsDictionary;
        }

        /// <summary>
        /// Adds mappings for every table whose ImportConfiguration property declares the data type.
        /// A failure on one table skips that table, and only cancellation escapes the loop. Finding
        /// no table at all throws.
        /// </summary>
        private void SetFieldMappings(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary)
        {
            foreach (var parameter in _sessionProvider.BackgroundSession.Tables)
            {
                try
                {
                    if (TryGetTable(parameter, syncable.DataType, out var table))
                    {
                        TryAddPair(syncable, fieldMappingsDictionary, table);
                    }
                }
                catch (OperationCanceledException)
                {
                    throw;
                }
                catch (Exception)
                {
                    var exTableName = (parameter as Table)?.Name ?? parameter?.ToString();
                }
            }
            if (fieldMappingsDictionary.Any() == false)
            {
                throw new InvalidOperationException($"No valid import mappings found for data type '{syncable.DataType}'.");
            }
        }

        /// <summary>
        /// Uses a single named table. Any failure while building its mappings propagates to the
        /// caller.
        /// </summary>
        private void SetFieldMappings(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, string tableName)
        {
            var table = _sessionProvider.BackgroundSession.Tables[tableName];
            AddPair(syncable, fieldMappingsDictionary, table);
        }

        /// <summary>
        /// Lets every exception through, including cancellation, unlike TryAddPair.
        /// </summary>
        private void AddPair(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, Table table)
        {
            try
            {
                AddPairCore(syncable, fieldMappingsDictionary, table);
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reports a failure as false, except for cancellation, which is rethrown.
        /// </summary>
        private bool TryAddPair(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, Table table)
        {
            try
            {
                AddPairCore(syncable, fieldMappingsDictionary, table);
                return true;
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (Exception)
            {
                // ignored
                return false;
            }
        }

        /// <summary>
        /// Looks up the table's info, finds the import type for the data type, and stores the
        /// mapping array under the table name. Adding a table name twice throws from
        /// Dictionary.Add.
        /// </summary>
        private void AddPairCore(ISyncable syncable, Dictionary<string, string[,]> fieldMappingsDictionary, Table table)
        {
            var tableInfo = FindTableInfo(table.Name);
            var importType = FindImportType(syncable.DataType, tableInfo);
            var fieldMappings = FieldMappingsToArray(importType.FieldMappings, table);
            fieldMappingsDictionary.Add(table.Name, fieldMappings);
        }

        private ITableInfo<SearchConfiguration, ImportConfiguration> FindTableInfo(string tableName)
        {
            if (_structuredTableProvider.TryFindTable(tableName, out var tableInfo))
            {
                return tableInfo;
            }

            throw new InvalidOperationException($"Table info for table '{tableName}' was not found.");
        }

        /// <summary>
        /// Yields the table only when the enumerated object is a Table and its import configuration
        /// names the data type. Otherwise it returns false with a null result.
        /// </summary>
        private bool TryGetTable(object parameter, string dataType, out Table result)
        {
            result = null;

            if (parameter is not Table table)
                return false;

            if (!CheckTable(table, dataType))
                return false;

            result = table;
            return true;
        }

        /// <summary>
        /// Returns false when the table has no ImportConfiguration property. Otherwise it parses
        /// the property as XML and looks for any ImportType element with a DataType attribute equal
        /// to the type, ignoring case. Malformed XML throws, and SetFieldMappings skips that table.
        /// </summary>
        private static bool CheckTable(Table table, string dataType)
        {
            if (!table.Properties.TryReadProperty("ImportConfiguration", out string import))
                return false;

            return XDocument.Parse(import)
                .Descendants("ImportType")
                .Attributes("DataType")
                .Any(a => a.Value.Equals(dataType, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Flattens the mappings into rows of five columns: query, query type name, target, field
        /// type name, and string length. For example, a Default mapping to a string field of length
        /// 50 gives a row with the type name and "50". A Function row gets null and "0" in the last
        /// two columns.
        /// </summary>
        private string[,] FieldMappingsToArray(List<FieldMapping> fieldMappings, Table table)
        {
            if (fieldMappings == null)
            {
                throw new InvalidOperationException($"Field mappings missing for table '{table.Name}'.");
            }

            var fieldMappingsCount = fieldMappings.Count;
            var fieldMappingsArray = new string[fieldMappingsCount, 5];

            for (int i = 0; i < fieldMappingsCount; i++)
            {
                fieldMappingsArray[i, 0] = fieldMappings[i].Query;
                var queryType = fieldMappings[i].QueryType;
                fieldMappingsArray[i, 1] = queryType.GetName();
                var target = fieldMappings[i].Target;
                fieldMappingsArray[i, 2] = target;

                switch (queryType)
                {
                    case QueryType.Default:
                    case QueryType.Constant:
                        // Default and Constant targets must exist as fields of the table, or the
                        // whole conversion throws.
                        if (!table.Fields.IsItem(target))
                        {
                            throw new InvalidOperationException($"Field mapping target '{target}' was not found in table '{table.Name}'.");
                        }
                        var orgDbFieldTypesEnum = table.Fields[target].Type;
                        fieldMappingsArray[i, 3] = orgDbFieldTypesEnum.GetName();
                        switch (orgDbFieldTypesEnum)
                        {
                            case OrgDbFieldTypesEnum.OrgString:
                                fieldMappingsArray[i, 4] = table.Fields[target].StringLength.ToString();
                                break;
                            default:
                                fieldMappingsArray[i, 4] = null;
                                break;
                        }
                        break;
                    case QueryType.Function:
                        fieldMappingsArray[i, 3] = null;
                        fieldMappingsArray[i, 4] = "0";
                        break;
                    default:
                        throw new ArgumentException("", nameof(queryType));
                }
            }

            return fieldMappingsArray;
        }

        /// <summary>
        /// Checks each level of configuration in turn and throws a specific
        /// InvalidOperationException at the first missing one. It then takes the first import type
        /// whose data type matches, ignoring case in the current culture. FileType plays no part
        /// here, unlike in CollectFieldMappings.
        /// </summary>
        private ImportType FindImportType(string dataType, ITableInfo<SearchConfiguration, ImportConfiguration> tableInfo)
        {
            if (tableInfo == null)
            {
                throw new InvalidOperationException($"Table info missing for data type '{dataType}'.");
            }

            var config = tableInfo.ImportConfig;
            if (config == null)
            {
                throw new InvalidOperationException($"Import configuration missing for table '{tableInfo.Name}' and data type '{dataType}'.");
            }

            if (config.ImportTypes == null)
            {
                throw new InvalidOperationException($"Import types missing for table '{tableInfo.Name}' and data type '{dataType}'.");
            }

            var importType = config.ImportTypes.FirstOrDefault(x => string.Equals(x.DataType, dataType, StringComparison.CurrentCultureIgnoreCase));
            if (importType == null)
            {
                throw new InvalidOperationException($"Import type for data type '{dataType}' was not found in table '{tableInfo.Name}'.");
            }

            return importType;
        }

        /// <summary>
        /// Only an Upload sync gets past the switch. The first record's last element is used as the
        /// table name and the one before it as the Oid. The lookup uses the interactive Session,
        /// not the background one, and searches the current transaction only. If the Oid is null or
        /// not found, nothing is shown.
        /// </summary>
        private void FocusOnRecord(ISyncable syncable, ISessionProvider sessionProvider)
        {
            using (var pool = _factory.Create<IComReleasePool>())
            {
                switch (syncable.SynchronizationType)
                {
                    case SyncingType.Download:
                        return;
                    case SyncingType.Upload:
                        break;
                    case SyncingType.DownloadUpload:
                        return;
                    default:
                        return;
                }
                var records = syncable.Records.First();
                var count = records.Length;
                var orgTableName = records[count - 1];
                var orgRecordOid = records[count - 2];
                var tables = pool.Infuse(sessionProvider.Session.Tables);
                var orgTable = pool.Infuse(tables[orgTableName]);
                if (orgRecordOid == null || !orgTable.FindOid(orgRecordOid.ToString(), OrgDbNavEnum.CurrentTransactionOnly)) return;
                sessionProvider.Application.ShowTable(orgTable);
                sessionProvider.Application.SetActiveWindow();
            }
        }
        /// <summary>
        /// An explicit interface implementation, so Dispose is reachable only through IDisposable.
        /// Any exception from disposing the queue is caught and dropped.
        /// </summary>
        void IDisposable.Dispose()
        {
            try
            {
                _queue?.Dispose();
            }
            catch (Exception) { }
        }
    }
}
