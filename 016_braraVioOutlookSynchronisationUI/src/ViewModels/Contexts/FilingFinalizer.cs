/*
 * Runs the final step of a selection chain. It gathers the fileable elements selected in the
 * attached selection sources and creates one observer per element. It builds a blueprint naming
 * the target table, record oid and cursor position, then awaits the filing service with the
 * blueprint and observers. Init must run first: it stores the master record and table, creates the
 * filing command and links this step after its predecessor. OnCreated then ties the command's
 * enabled state to selection changes. After each filing attempt, Continue walks back through the
 * chain so earlier steps can resume. OnOlSynchronizationProc instead passes a syncable straight to
 * the service and reports the outcome in StateDescription.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    internal sealed class FilingFinalizer : SelectionStep, IFilingFinalizer<Models.DTO.Serialization.GroupInfo, Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration>
    {
        /// <summary>
        /// Set by Init; its Name keys the table lookups in both sessions in ArchiveAsync and
        /// IsUnlinkedImportTable.
        /// </summary>
        private API.Interfaces.Models.DTO.BraraVio.ITableInfo<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration>? _table;

        /// <summary>
        /// Set by Init; an empty RecordOid sends ArchiveAsync down the import-table path or to the
        /// "no record" message, and a non-empty one is resolved through the intersecting table.
        /// </summary>
        private API.Interfaces.Models.DTO.BraraVio.IRecordInfo<Models.DTO.Serialization.GroupInfo>? _masterRecord;

        /// <summary>
        /// Init sets it true, and ArchiveAsync sets it false before the first await. Only another
        /// Init call sets it back to true.
        /// </summary>
        private bool _canArchive;

        /// <summary>
        /// Creates the observers, blueprints, COM release pools and notify icon presenter used
        /// below.
        /// </summary>
        private readonly API.Interfaces.Services.Factories.IInstanceFactory _factory;

        private string? _stateDescription;

        public FilingFinalizer(API.Interfaces.Services.Factories.IInstanceFactory factory)
        {
            _factory = factory;
        }



        /// <summary>
        /// Assigned from outside; HasSelection and ArchiveAsync read the selected elements of every
        /// source, and OnCreated subscribes to each SelectionChanged.
        /// </summary>
        public System.Collections.Generic.IEnumerable<API.Interfaces.UIInfrastructure.Selections.IElementSelectionSource>? SelectionSources { get; set; }

        public API.Interfaces.Services.Filing.IFilingService<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> ArchivingService { get; set; }

        public API.Interfaces.Services.UI.IDispatcherService DispatcherService { get; set; }

        public API.Interfaces.Managers.Filing.IStructuredTableProvider<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> StructuredTableProvider { get; set; }

        public API.Interfaces.DataAccess.Providers.ISessionProvider SessionProvider { get; set; }

        public System.Collections.ObjectModel.ObservableCollection<API.Interfaces.UIInfrastructure.ViewModels.Contexts.IFilingObserver>? Observers { get; set; }

        public API.Interfaces.UIInfrastructure.Commands.IRelayCommand? FilingCommand { get; set; }

        public API.Interfaces.UIInfrastructure.Commands.IRelayCommand? SynchronizationProcCommand { get; set; }

        public string? StateDescription
        {
            get => _stateDescription;
            set
            {
                // The equality guard raises PropertyChanged only on a real change.
                if (_stateDescription == value)
                    return;

                _stateDescription = value;
                OnPropertyChanged(() => StateDescription);
            }
        }

        /// <summary>
        /// Set true in the finally block of ArchiveAsync for success, failure and the no-record
        /// case alike; unlike the other properties it raises no change notification.
        /// </summary>
        public bool IsCompleted { get; set; }

        public bool CanArchive
        {
            get => _canArchive;
            set
            {
                if (_canArchive == value)
                    return;

                _canArchive = value;
                OnPropertyChanged(() => CanArchive);
            }
        }

        /// <summary>
        /// Is true as soon as one source has at least one IFileable among its selected elements,
        /// and false for a null or empty source list. Example: a source with only plain elements
        /// plus one source with a fileable gives true.
        /// </summary>
        public bool HasSelection => SelectionSources?.Any(x => x.SelectedElements.OfType<API.Interfaces.Gateways.Capabilities.IFileable>().Any()) is true;

        public API.Interfaces.Models.DTO.BraraVio.IRecordInfo<Models.DTO.Serialization.GroupInfo>? MasterRecord => _masterRecord;

        public void Init(API.Interfaces.UIInfrastructure.ViewModels.Contexts.ISelectionStep predecessor, API.Interfaces.Models.DTO.BraraVio.IRecordInfo<Models.DTO.Serialization.GroupInfo>? masterRecord, API.Interfaces.Models.DTO.BraraVio.ITableInfo<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration>? table)
        {
            _table = table;
            _masterRecord = masterRecord;
            Observers = new ObservableCollection<API.Interfaces.UIInfrastructure.ViewModels.Contexts.IFilingObserver>();
            // The command is enabled only while HasSelection holds;
            // OnSelectionSourceSelectionChanged makes the UI ask again.
            FilingCommand = new Commands.RelayCommand
            {
                CanExecuteCallback = x => HasSelection,
                ExecuteCallback = OnFiling
            };

            // Links in both directions, so Continue can later walk back through Previous from this
            // step.
            Previous = predecessor;
            Previous.Next = this;

            CanArchive = true;
        }

        public void OnCreated()
        {
            try
            {
                // Must run after SelectionSources is assigned, since each source is subscribed to
                // here.
                SelectionSources.ForEach(x => x.SelectionChanged += OnSelectionSourceSelectionChanged);
            }
            catch (System.Exception)
            {
            }
        }

        /// <exception cref="System.OperationCanceledException"></exception>
        /// <exception cref="System.Exception"></exception>
        public async System.Threading.Tasks.Task OnOlSynchronizationProc(API.Interfaces.Gateways.Selections.ISyncable syncable)
        {
            try
            {
                await OlSynchronizationProcAsync(syncable).ConfigureAwait(true);
            }
            catch (System.OperationCanceledException)
            {
                throw;
            }
            catch (System.Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Release all resources
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Observers are disposed and the selection handlers are removed, so the sources stop
            // referencing this step.
            base.Dispose(disposing);

            try
            {
                Observers?.ForEach(x => x.Dispose());
                SelectionSources?.ForEach(x => x.SelectionChanged -= OnSelectionSourceSelectionChanged);
            }
            catch (System.Exception)
            {
            }
        }

        private void OnSelectionSourceSelectionChanged(object sender, System.EventArgs e)
        {
            // Makes bound controls re-evaluate CanExecuteCallback, which is HasSelection.
            FilingCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// This is the command callback. A Storyboard parameter is started before the filing. A
        /// failure of the dispatcher-thread assertion, which sits outside the try in ArchiveAsync,
        /// arrives here.
        /// </summary>
        private async void OnFiling(object obj)
        {
            try
            {
                if (obj is System.Windows.Media.Animation.Storyboard storyboard)
                    storyboard.Begin();

                await ArchiveAsync();
            }
            catch (System.Exception)
            {
            }
        }

        private async System.Threading.Tasks.Task ArchiveAsync()
        {
            /* stop ui-interactions */
            DispatcherService.AssertDispatcherThread();
            // Cleared before any await, so CanArchive is already false for the whole filing.
            CanArchive = false;
            try
            {
                // IsUnlinkedImportTable is queried only when RecordOid is empty, because &&
                // short-circuits. The flag selects the import-table-only path.
                var toUpdateDatabase = string.IsNullOrEmpty(_masterRecord.RecordOid) && IsUnlinkedImportTable();
                // There are three outcomes. A non-empty oid resolves the record through the
                // intersecting table. An empty oid on a table without master tables files against
                // that table's current record. An empty oid on a table with master tables skips
                // filing and shows the message below.
                if (!string.IsNullOrEmpty(_masterRecord.RecordOid) || toUpdateDatabase)
                {
                    // The selection is snapshotted as an array before any await, so later
                    // selection changes don't alter this filing.
                    var fileables = SelectionSources.SelectMany(x => x.SelectedElements.OfType<API.Interfaces.Gateways.Capabilities.IFileable>()).ToArray();
                    // Materialised with ToArray, so the same observer instances reach both the
                    // Observers collection and the filing service.
                    var observers = fileables.Select(x =>
                    {
                        var observer = _factory.Create<API.Interfaces.UIInfrastructure.ViewModels.Contexts.IFilingObserver>();
                        observer.Init(x);
                        return observer;
                    }).ToArray();

                    var blueprint = _factory.Create<API.Interfaces.Models.DTO.BraraVio.IBlueprint<Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration>>();
                    blueprint.Table = _table;
                    if (toUpdateDatabase)
                    {
                        /* just update database: the record that the user's table stands on (the filing writes with the background session) */
                        using var pool = _factory.Create<API.Interfaces.Managers.Interops.IComReleasePool>();
                        // Reads the current record of the user's table in the foreground Session;
                        // a null oid becomes an empty string. The Tables collection and the table
                        // both pass through the pool, which is disposed at the end of the using
                        // block.
                        blueprint.RecordOid = pool.Infuse(pool.Infuse(SessionProvider.Session.Tables)[_table.Name]).RecordOid ?? string.Empty;
                        // The cursor position follows the oid. Example: an empty oid gives
                        // BeforeFirst, and any other value gives OnRootLevel.
                        blueprint.Position = blueprint.RecordOid.Length == 0 ? API.Enums.BraraVio.CursorPosition.BeforeFirst : API.Enums.BraraVio.CursorPosition.OnRootLevel;
                    }
                    else
                    {
                        /* get recordoid with background-session not to interfere with frontend-visibility */
                        await System.Threading.Tasks.Task.Run(() =>
                        {
                            // Runs on a thread-pool thread against BackgroundSession. FindOid
                            // first positions the master record's table, and only then is
                            // RecordOid read from the intersecting table, so these two steps must
                            // keep their order. Without an intersection, an
                            // InvalidOperationException reaches the catch below and its message
                            // becomes the state text.
                            if (StructuredTableProvider.TryFindIntersection(_masterRecord.TableName, out var masterTable))
                            {
                                /* get output oid of main-table */
                                using var pool = _factory.Create<API.Interfaces.Managers.Interops.IComReleasePool>();
                                var database = SessionProvider.BackgroundSession;
                                var tables = pool.Infuse(database.Tables);
                                var table1 = pool.Infuse(tables[_masterRecord.TableName]);
                                /* set current record at main-table to the given record-oid */
                                table1.FindOid(_masterRecord.RecordOid);
                                var table2 = pool.Infuse(tables[masterTable.Name]);
                                blueprint.RecordOid = table2.RecordOid;
                            }
                            else
                                throw new System.InvalidOperationException(string.Format("No intersection found between table {0} and a import table.", _masterRecord.TableName));
                        });
                    }

                    // Observers are added before the await, so the UI can show each item's
                    // progress while the filing runs.
                    Observers.AddRange(observers);
                    /* write out: wait for completion */
                    await ArchivingService.OrgSynchronizationProc(blueprint, observers);
                    // Set only after the service task has completed without throwing.
                    StateDescription = "Speichervorgang abgeschlossen.";
                }
                else
                {
                    // Names the master record's table and item name, so the user knows which
                    // record to create before filing again.
                    StateDescription = $@"In der Tabelle: '{_masterRecord.TableName}' existiert kein Datensatz. Bitte legen Sie eine(n) {_masterRecord.ItemName} an.";
                }
            }
            catch (System.Exception e)
            {
                // Every failure in the try, including the missing-intersection case, ends up only
                // as the displayed message.
                StateDescription = e.Message;
            }
            finally
            {
                IsCompleted = true;
            }

            try
            {
                // Runs after every outcome, whether the filing succeeded, failed or was skipped.
                Continue();
            }
            catch (System.Exception)
            {
            }
        }



        /// <summary>
        /// Returns true when the table named by _table reports no master tables in the background
        /// session. The COM objects are released when the pool is disposed.
        /// </summary>
        private bool IsUnlinkedImportTable()
        {
            using var pool = _factory.Create<API.Interfaces.Managers.Interops.IComReleasePool>();
            var database = SessionProvider.BackgroundSession;
            var tables= pool.Infuse(database.Tables);
            var table = pool.Infuse(tables[_table.Name]);
            return !table.MasterTables;
        }

        /// <summary>
        /// Walks the Previous links from this step towards the start. Each table selection step
        /// passed on the way is finalized. The walk stops at the first record selection step after
        /// calling SynthesizeArchivingProcessor(true). Example: in a chain record step, table step,
        /// this step, the table step is finalized first, then the record step is called. Without a
        /// record step, the walk runs to the head of the chain.
        /// </summary>
        private void Continue()
        {
            API.Interfaces.UIInfrastructure.ViewModels.Contexts.ISelectionStep? current = this;
            while (current.Previous is not null)
            {
                current = current.Previous;

                if (current is API.Interfaces.UIInfrastructure.ViewModels.Contexts.IRecordSelectionStep<Models.DTO.Serialization.GroupInfo, Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> recordSelectionStep)
                {
                    recordSelectionStep.SynthesizeArchivingProcessor(true);
                    break;
                }

                if (current is API.Interfaces.UIInfrastructure.ViewModels.Contexts.ITableSelectionStep<Models.DTO.Serialization.GroupInfo, Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration> tableSelectionStep)
                {
                    tableSelectionStep.FinalizeSelection();
                }
            }
        }

        /// <exception cref="System.OperationCanceledException"></exception>
        /// <exception cref="System.Exception"></exception>
        private async System.Threading.Tasks.Task OlSynchronizationProcAsync(API.Interfaces.Gateways.Selections.ISyncable syncable)
        {
            // Created before the call, because its TaskCompletionSource supplies the message when
            // the filing is cancelled.
            var notifyIconPresenter = _factory.Create<API.Interfaces.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter>();
            DispatcherService.AssertDispatcherThread();
            try
            {
                // ConfigureAwait(true) resumes on the captured context, so StateDescription is set
                // back on the dispatcher thread asserted above.
                await ArchivingService.OlSynchronizationProc(syncable).ConfigureAwait(true);
                StateDescription = "Speichervorgang abgeschlossen.";
            }
            catch (System.OperationCanceledException)
            {
                // On cancellation, the message and inner exception are taken from the presenter's
                // faulted task and rethrown as a new OperationCanceledException. Any other
                // exception is only shown in StateDescription and not rethrown.
                StateDescription = notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException?.Message;
                throw new System.OperationCanceledException(notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException?.Message, notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException);
            }
            catch (System.Exception e)
            {
                StateDescription = e.Message;
            }
        }
    }
}
