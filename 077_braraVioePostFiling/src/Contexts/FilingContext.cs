/*
 * Central state object for the filing UI, exported through MEF as itself, as IStepComposer and as
 * ISettingsProvider. It holds the persisted filing flags, the current FilingMode, the chain of
 * SelectionStep objects, search results and errors, and raises change notifications for each.
 * Imports arrive after construction, so event wiring to them waits until OnImportsSatisfied.
 * InitializeAsync must run on the dispatcher thread, after which it checks the connection,
 * snapshots tables and loads search categories. Filing calls append a FilingFinalizer step and run
 * its command only once FillingStoryBoard is assigned. Settings round-trip as XML in the current
 * user's private properties.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using System.Windows.Media.Animation;
using System.Xml.Serialization;
using log4net;
using braraVio.ePost.Auxiliary.Extensions;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models;
using braraVio.ePost.Filing.Models.Serialization;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;
using braraVio.Outlook.Synchronisation.Contracts.Factories;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    ///     Provides services needed by all related classes in the filing context.
    /// </summary>
    [Export(typeof(IStepComposer))]
    [Export]
    [Export(typeof(ISettingsProvider))]
    public sealed class FilingContext : SelectionObject, IPartImportsSatisfiedNotification, IStepComposer, ISettingsProvider
    {
        /// <summary>
        /// Key under which the settings XML is stored in the user's private properties;
        /// RestoreSettings and StoreSettings must use the same key for the values to round-trip.
        /// </summary>
        private const string SETTINGS_PROPERTY_NAME = "FilingSettings";

        private static readonly ILog Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod()?.DeclaringType);

        private bool _isConnected;
        private bool _isInitialized;
        private bool _showHiddenRecords;
        private bool _deleteAfterArchiving;
        private bool _isAutoPositionEnabled;
        private bool _storeMessageAsDocument;
        private bool _isElementSelected;
        private string _activeTenant;
        private bool _isTenantFilterActive;
        private bool _isShowRecordsForAllTenants;
        private ActivityState _activityState;
        private FilingMode _mode;
        /// <summary>
        /// Assigning this storyboard is the trigger that DirectStore and DirectFile wait for before
        /// they execute their filing command.
        /// </summary>
        private Storyboard _fillingStoryBoard;

        public FilingContext()
        {
            // The collection subscriptions keep computed properties current: ShowActiveTenant
            // reads Steps.Count and CurrentSearchResults.Count, so any change to either collection
            // re-raises its notification.
            SearchCategories = new ObservableCollection<SearchCategoryContext>();
            Steps = new ObservableCollection<SelectionStep>();
            Steps.CollectionChanged += (sender, e) => OnPropertyChanged(() => ShowActiveTenant);
            CurrentSearchResults = new ObservableCollection<RecordInfo>();
            CurrentSearchResults.CollectionChanged += (sender, e) =>
            {
                OnPropertyChanged(() => CurrentSearchResults);
                OnPropertyChanged(() => ShowActiveTenant);
            };
            CurrentSearchValues = new ObservableCollection<string>();
            CurrentSearchValues.CollectionChanged += (sender, e) => OnPropertyChanged(() => CurrentSearchValues);
            Errors = new ObservableCollection<ErrorContext>();
            // Adding any error forces the Erroneous state; removing errors never resets it, so
            // callers must set ActivityState themselves after clearing.
            Errors.CollectionChanged += (sender, e) =>
            {
                if (Errors.Count > 0) ActivityState = ActivityState.Erroneous;
            };

            // SelectionChanged and IsSelected come from the SelectionObject base; selecting this
            // context discards unfinished finalizer steps (see CleanUpSteps).
            SelectionChanged += OnSelectionChanged;
        }

        public event EventHandler SettingsChanged;
        public event EventHandler ActivityStateChanged;
        public event EventHandler ConnectionStateChanged;
        public event EventHandler SelectedNodeChanged;
        public event EventHandler<ItemCollectionChangedEventArgs> ItemCollectionChanged;
        public event EventHandler ModeChanged;
        public event EventHandler TableChanged;

        /// <summary>
        /// MEF fills these imports after the constructor has run, so they are still null inside it.
        /// </summary>
        [Import]
        public IDispatcherService DispatcherService { get; set; }

        [Import]
        internal StructuredTableProvider StructuredTableProvider { get; set; }

        [Import]
        public ISessionProvider SessionProvider { get; set; }

        [Import]
        public SearchMemory SearchMemory { get; set; }

        [Import]
        public ContextFactory ContextFactory { get; set; }

        [ImportMany]
        public IEnumerable<IElementSelectionSource> SelectionSources { get; set; }

        public ObservableCollection<ErrorContext> Errors { get; set; }
        public ObservableCollection<SearchCategoryContext> SearchCategories { get; set; }
        public ObservableCollection<string> CurrentSearchValues { get; set; }
        public ObservableCollection<RecordInfo> CurrentSearchResults { get; set; }

        /// <summary>
        ///     Indicates the DB instance's current tenant name if tenant support is enabled.
        /// </summary>
        public string ActiveTenant
        {
            get { return _activeTenant; }
            set
            {
                if (_activeTenant == value)
                    return;

                _activeTenant = value;
                OnPropertyChanged(() => ActiveTenant);
                OnPropertyChanged(() => ShowActiveTenant);
            }
        }

        /// <summary>
        ///     Determines if the active tenant panel should be shown or hidden.
        /// </summary>
        public bool ShowActiveTenant
        {
            // True only when a session exists, the view is complex (search mode with results, or
            // direct mode), at least one step exists and the session has more than one tenant.
            // Example: Search mode, 3 results, 1 step, 2 tenants gives true; the same with 0
            // results returns false before the tenant collection is read.
            get
            {
                if (SessionProvider.Session == null) return false;
                var isComplexView = (IsSearchMode && CurrentSearchResults.Count > 0) || Mode == FilingMode.Direct;
                if (!isComplexView) return false;
                using (var releasePool = new ComReleasePool())
                {
                    var tenants = releasePool.Infuse(SessionProvider.Session.Tenants);
                    return Steps.Count > 0 && tenants.Count > 1;
                }
            }
        }

        public FilingMode Mode
        {
            get { return _mode; }
            // The setter re-raises every Is*Mode flag and ShowActiveTenant because those getters
            // compute from Mode and have no backing fields, then raises ModeChanged last.
            set
            {
                if (_mode == value) return;
                _mode = value;
                OnPropertyChanged(() => Mode);
                OnPropertyChanged(() => ShowActiveTenant);
                OnPropertyChanged(() => IsSearchMode);
                OnPropertyChanged(() => IsNotDirectMode);
                OnPropertyChanged(() => IsNotSearchMode);
                OnPropertyChanged(() => IsDirectMode);
                OnPropertyChanged(() => IsDirecterMode);
                OnPropertyChanged(() => IsNotDirecterMode);
                OnModeChanged();
            }
        }

        public bool IsSearchMode => Mode == FilingMode.Search;

        public bool IsNotSearchMode => !IsSearchMode;

        public bool IsDirectMode => Mode == FilingMode.Direct;

        public bool IsNotDirectMode => !IsDirectMode;

        public bool IsDirecterMode => Mode == FilingMode.Directer;

        public bool IsNotDirecterMode => !IsDirecterMode;

        /// <summary>
        ///     Determines if a hidden record is visible in result list.
        /// </summary>
        public bool ShowHiddenRecords
        {
            get => _showHiddenRecords;
            // Besides notifying, a change refreshes the expanded record selector without waiting
            // for it and raises SettingsChanged, so hidden records appear or vanish immediately.
            set
            {
                if (_showHiddenRecords == value) return;
                _showHiddenRecords = value;
                OnPropertyChanged(() => ShowHiddenRecords);
                OnHiddenRecordsChanged();
                OnSettingsChanged();
            }
        }

        /// <summary>
        ///     Determines if an email should be deleted after it has been archived.
        /// </summary>
        public bool DeleteAfterArchiving
        {
            get { return _deleteAfterArchiving; }
            // SettingsChanged is raised before PropertyChanged, here and in the other persisted
            // flags.
            set
            {
                if (_deleteAfterArchiving == value) return;
                _deleteAfterArchiving = value;
                OnSettingsChanged();
                OnPropertyChanged(() => DeleteAfterArchiving);
            }
        }

        public bool StoreMessageAsDocument
        {
            get => _storeMessageAsDocument;
            set
            {
                if (value == _storeMessageAsDocument) return;
                _storeMessageAsDocument = value;
                OnSettingsChanged();
                OnPropertyChanged(() => StoreMessageAsDocument);
            }
        }

        /// <summary>
        ///     Determines if an archived email should be inserted at the top of the document list.
        /// </summary>
        public bool IsAutoPositionEnabled
        {
            get { return _isAutoPositionEnabled; }
            set
            {
                if (_isAutoPositionEnabled == value) return;
                _isAutoPositionEnabled = value;
                OnSettingsChanged();
                OnPropertyChanged(() => IsAutoPositionEnabled);
            }
        }

        /// <summary>
        /// Not persisted; MatchActiveTenant sets it from the session's ShowRecordsForAllTenants
        /// flag.
        /// </summary>
        public bool IsTenantFilterActive
        {
            get => _isTenantFilterActive;
            set
            {
                if (_isTenantFilterActive == value) return;
                _isTenantFilterActive = value;
                OnPropertyChanged(() => IsTenantFilterActive);
            }
        }

        public ActivityState ActivityState
        {
            get { return _activityState; }
            // ActivityStateChanged fires before PropertyChanged, so event listeners see the new
            // value first.
            set
            {
                if (_activityState == value) return;
                _activityState = value;
                OnActivityStateChanged();
                OnPropertyChanged(() => ActivityState);
            }
        }

        public bool IsInitialized
        {
            get => _isInitialized;
            // The setter is private; only InitializeAsync changes it.
            private set
            {
                if (_isInitialized == value) return;
                _isInitialized = value;
                OnPropertyChanged(() => IsInitialized);
            }
        }

        public bool IsConnected
        {
            get => _isConnected;
            set
            {
                if (_isConnected == value) return;
                _isConnected = value;
                OnConnectionStateChanged();
                OnPropertyChanged(() => IsConnected);
                OnPropertyChanged(() => IsNotConnected);
            }
        }

        public bool IsNotConnected => !IsConnected;

        public bool IsNoElementSelected => !IsElementSelected;

        public bool IsElementSelected
        {
            get { return _isElementSelected; }
            set
            {
                if (_isElementSelected == value) return;
                _isElementSelected = value;
                OnPropertyChanged(() => IsElementSelected);
                OnPropertyChanged(() => IsNoElementSelected);
            }
        }

        public ObservableCollection<SelectionStep> Steps { get; private set; }

        /// <summary>
        /// These explicit implementations hand out the same observable collections, so steps or
        /// errors added through IStepComposer still raise CollectionChanged and the handlers above.
        /// </summary>
        IList<SelectionStep> IStepComposer.Steps => Steps;

        IList<ErrorContext> IStepComposer.Errors => Errors;

        public Storyboard FillingStoryBoard
        {
            get => _fillingStoryBoard;
            set
            {
                if (_fillingStoryBoard == value) return;
                _fillingStoryBoard = value;
                OnPropertyChanged(nameof(FillingStoryBoard));
            }
        }

        public void OnActivityStateChanged()
        {
            ActivityStateChanged?.Invoke(this, EventArgs.Empty);
        }

        public void OnModeChanged()
        {
            if (ModeChanged != null)
            {
                ModeChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Each step is disposed before the list is cleared; setting Mode afterwards raises its
        /// notifications while Steps is already empty.
        /// </summary>
        public void ResetMode()
        {
            Steps.ForEach(x => x.Dispose());
            Steps.Clear();
            Mode = FilingMode.None;
        }

        /// <summary>
        /// Order matters: old steps are disposed and cleared, the mode is set, tenants are aligned,
        /// and SyncingFactory is assigned on ContextFactory before the tracker is created. The
        /// tracker over the import root tables then becomes the only step.
        /// </summary>
        public void SwitchToDirectMode(ISyncingFactory syncingFactory)
        {
            Steps.ForEach(x => x.Dispose());
            Steps.Clear();
            Mode = FilingMode.Direct;

            MatchActiveTenant();
            var tables = StructuredTableProvider.GetImportRootTables();
            ContextFactory.SyncingFactory = syncingFactory;
            var probabilisticTracker = ContextFactory.CreateSelectionTracker(tables);
            Steps.Add(probabilisticTracker);
        }

        public void ClearSteps()
        {
            // Unlike ResetMode, this tolerates a null Steps collection.
            if (Steps == null) return;
            Steps.ForEach(x => x.Dispose());
            Steps.Clear();
        }

        /// <summary>
        ///     Returns if the DB instance's connection is still valid.
        /// </summary>
        /// <returns><c>True</c> if the DB instance is still available, <c>false</c> otherwise.</returns>
        public bool CheckValidConnection()
        {
            // Reading Application.Version acts as a probe: any exception from it is caught, logged
            // and reported as no connection. Every path updates IsConnected, which raises
            // ConnectionStateChanged only when the value actually flips.
            try
            {
                if (SessionProvider.Application == null)
                {
                    IsConnected = false;
                    return false;
                }

                var version = SessionProvider.Application.Version;
                IsConnected = true;
                return IsConnected;
            }
            catch (Exception ex)
            {
                IsConnected = false;
                Log.Error("no valid connection", ex);
                return IsConnected;
            }
        }

        public async Task InitializeAsync()
        {
            // Must run on the dispatcher thread. A missing connection throws
            // InvalidOperationException before any state changes. If the snapshot throws,
            // ActivityState stays Initializing and IsInitialized stays false.
            DispatcherService.AssertDispatcherThread();
            try
            {
                var isConnected = CheckValidConnection();

                if (!isConnected)
                {
                    throw new InvalidOperationException();
                }

                IsInitialized = false;
                ActivityState = ActivityState.Initializing;

                // The snapshot must finish before LoadSearchCategories, which reads SearchTables
                // from the same provider.
                await TakeSnapshotAsync();
                LoadSearchCategories();

                ActivityState = ActivityState.Idle;
                IsInitialized = true;
            }
            finally
            {
            }
        }

        /// <summary>
        ///     Performs direct store.
        /// </summary>
        /// <param name="table">The target table.</param>
        /// <param name="syncingFactory">The factory used for synchronisation.</param>
        public void DirectStore(TableInfo table, ISyncingFactory syncingFactory)
        {
            // Aligns the tenant and appends a finalizer step for the table, then defers execution.
            // The handler fires on the next FillingStoryBoard change, removes itself so it runs
            // once, and passes the storyboard to the command. Because the setter ignores an
            // unchanged value, reassigning the same storyboard does not trigger it.
            MatchActiveTenant();

            SetFilingFinalizer(syncingFactory, out var fil, table);

            // Declared as null first so the lambda can refer to itself when it unsubscribes.
            PropertyChangedEventHandler ev = null;
            ev = (sender, e) =>
            {
                if (e.PropertyName != nameof(FillingStoryBoard)) return;
                PropertyChanged -= ev;
                fil.FilingCommand.Execute(FillingStoryBoard);
            };
            PropertyChanged += ev;
        }

        public async Task<object> OlSynchronizationProcAsync(ISyncingFactory syncingFactory, ISyncable syncable)
        {
            // Flow: save the foreground ShowRecordsForAllTenants flag and show all tenants in the
            // background session, add a synchronisation processor step, run it, wait for the
            // presenter's TaskCompletionSource, then write the saved flag back.
            var notifyIconPresenter = syncingFactory.Instantiate<INotifyIconPresenter>();

            MatchActiveTenant(true);

            SetFilingFinalizer(syncingFactory, out var fil);

            await fil.OnOlSynchronizationProc(syncingFactory, syncable);

            var result = await notifyIconPresenter.TaskCompletionSource.Task;

            // With isSetInitialValue true, the saved flag is written to both the foreground and
            // the background tables.
            MatchActiveTenant(_isShowRecordsForAllTenants, true);
            return result;
        }

        public TableInfo GetCurrentImportTable(string elementDataType)
        {
            // Returns the snapshot TableInfo whose name equals the active table's, only if an
            // intersection entry exists, it is an import table with a config, and, when
            // elementDataType is given, one import type matches it case-insensitively. Example:
            // "MAIL" matches an import type "Mail"; a null or empty type skips that check.
            var session = StructuredTableProvider.SessionProvider.Application;
            var activeTable = session.ActiveTable;
            var tables = StructuredTableProvider.Tables;

            if (activeTable == null) return null;
            TableInfo table = null;
            // The whole list is scanned, so when names repeat the last match wins.
            foreach (var x in tables)
            {
                if (x.Name == activeTable.Name)
                    table = x;
            }
            if (table == null) return null;
            if (!StructuredTableProvider.TryFindIntersection(table.Name, out var tableI)) return null;
            if (!table.IsImportTable || table.ImportConfig == null)
                return null;
            if (!string.IsNullOrEmpty(elementDataType) && table.ImportConfig.ImportTypes.All(x => !string.Equals(x.DataType, elementDataType, StringComparison.InvariantCultureIgnoreCase))) return null;
            return table;
        }

        /// <summary>
        ///     Performs direct filing.
        /// </summary>
        /// <param name="table">The target table.</param>
        public void DirectFile(TableInfo table)
        {
            MatchActiveTenant();

            FilingFinalizer fil = null;
            if (Steps.Count == 0)
                fil = ContextFactory.CreateArchivingProcessor(new RootSelectionStep(new List<RecordInfo>()), new RecordInfo(table.PrimaryMaster), table);
            else
                fil = ContextFactory.CreateArchivingProcessor(Steps.Last(), new RecordInfo(table.PrimaryMaster), table);

            Steps.Add(fil);
            PropertyChangedEventHandler ev = null;
            ev = (sender, e) =>
            {
                if (e.PropertyName != nameof(FillingStoryBoard)) return;
                PropertyChanged -= ev;
                fil.FilingCommand.Execute(FillingStoryBoard);
            };
            PropertyChanged += ev;
        }

        /// <summary>
        /// Does nothing when the connection check fails or in direct mode; otherwise it replays the
        /// last search command, if any, with a null parameter.
        /// </summary>
        public void Refresh()
        {
            var isConnected = CheckValidConnection();

            if (!isConnected)
            {
                return;
            }

            if (IsDirectMode)
            {
                return;
            }

            var command = SearchMemory.LastSearchCommand;
            command?.Execute(null);
        }

        public void OnSelectedNodeChanged(EventArgs e)
        {
            if (SelectedNodeChanged != null) SelectedNodeChanged(this, e);
        }

        /// <summary>
        /// Three cases. With no flag, the background tables copy the foreground
        /// ShowRecordsForAllTenants. With a flag and isSetInitialValue false, the foreground value
        /// is saved to _isShowRecordsForAllTenants and only the background gets the flag. With a
        /// flag and true, both get it. The background active tenant is then made to match the
        /// foreground one by Name.
        /// </summary>
        internal void MatchActiveTenant(bool? isShowRecordsForAllTenants = null, bool isSetInitialValue = false)
        {
            using (var releasePool = new ComReleasePool())
            {
                var backgroundTables = releasePool.Infuse(SessionProvider.BackgroundSession.Tables);
                var tables = releasePool.Infuse(SessionProvider.Session.Tables);

                if (isShowRecordsForAllTenants != null && !isSetInitialValue)
                {
                    _isShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
                    backgroundTables.ShowRecordsForAllTenants = (bool)isShowRecordsForAllTenants;
                }
                else if (isShowRecordsForAllTenants != null && isSetInitialValue)
                {
                    tables.ShowRecordsForAllTenants = (bool)isShowRecordsForAllTenants;
                    backgroundTables.ShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
                }
                else
                {
                    backgroundTables.ShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
                }

                // Derived from the foreground flag in all three cases, so only the first and third
                // branches can change it.
                IsTenantFilterActive = !tables.ShowRecordsForAllTenants;

                var backgroundTenant = releasePool.Infuse(backgroundTables.ActiveTenant);
                var tenant = releasePool.Infuse(tables.ActiveTenant);

                // When the names already match, only the display name is published and no tenant
                // switch happens.
                if (backgroundTenant.Name == tenant.Name)
                {
                    ActiveTenant = tenant.DisplayName;
                    return;
                }

                var tenants = releasePool.Infuse(SessionProvider.BackgroundSession.Tenants);

                // First throws InvalidOperationException when the background session has no tenant
                // with the foreground tenant's name.
                var backgroundActiveTenant = releasePool.Infuse(tenants.Cast<Tenant>().First(x => x.Name == tenant.Name));

                // The assignment goes through SessionProvider.BackgroundSession.Tables rather than
                // the pooled backgroundTables local.
                SessionProvider.BackgroundSession.Tables.ActiveTenant = backgroundActiveTenant;
                ActiveTenant = backgroundActiveTenant.DisplayName;
            }
        }

        /// <summary>
        /// Only the matches are used; they replace the whole step chain with a single match
        /// selector.
        /// </summary>
        internal void VisualizeSearchResults(IEnumerable<RecordInfo> matches, IEnumerable<IFileable> elements)
        {
            UpdateClassicView(matches);
        }

        internal void FocusRecord(RecordInfo record)
        {
            // Resolves the record's table by name and searches for its oid; only when FindOid
            // reports success is that table shown and the application window activated.
            var application = SessionProvider.Application;
            using (var releasePool = new ComReleasePool())
            {
                var database = application.Database;
                var tables = releasePool.Infuse(database.Tables);
                var table = releasePool.Infuse(tables[record.TableName]);
                var recordfound = table.FindOid(record.RecordOid);
                if (!recordfound) return;
                application.ShowTable(table);
                application.SetActiveWindow();
            }
        }

        internal void NotifyItemCollectionChanged(ItemCollectionChangedEventArgs e)
        {
            ItemCollectionChanged?.Invoke(this, e);
        }

        /// <summary>
        ///     To be invoke when the table has changed.
        /// </summary>
        private void OnTableChanged()
        {
            if (TableChanged != null) TableChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Runs as async void, so exceptions from the refresh are caught and logged here rather
        /// than escaping to the caller's synchronization context.
        /// </summary>
        private async void OnHiddenRecordsChanged()
        {
            try
            {
                await RefreshActiveSelectorAsync();
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        ///     Invoked when a setting has been changed.
        /// </summary>
        private void OnSettingsChanged()
        {
            SettingsChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnConnectionStateChanged()
        {
            ConnectionStateChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        ///     Take snpashot of a snapshot of all available tables and selectors and their respective fields. This step may
        ///     take a while.
        /// </summary>
        private async Task TakeSnapshotAsync()
        {
            // Runs on the thread pool so the dispatcher thread stays responsive during the
            // potentially long snapshot.
            await Task.Run(() => StructuredTableProvider.TakeSnapshot());
        }

        /// <summary>
        ///     If a step is actively expanded, then it should be refreshed, so that the change to hide records or not becomes
        ///     aware.
        /// </summary>
        private async Task RefreshActiveSelectorAsync()
        {
            // Only the first expanded RecordSelectionStep is refreshed; collapsed selectors pick
            // up the flag whenever they next load.
            var selector = Steps.OfType<RecordSelectionStep>().FirstOrDefault(x => x.IsExpanded);

            if (selector != null)
            {
                await selector.RefreshAsync();
            }
        }

        /// <summary>
        ///     Loads available search categories based on registered table types.
        /// </summary>
        private void LoadSearchCategories()
        {
            DispatcherService.AssertDispatcherThread();

            // Categories are grouped by name and only the first of each group becomes a
            // SearchCategoryContext. Example: two search tables that both define "Customer" yield
            // one context, built from whichever table comes first in SearchTables.
            var categories = CollectSearchCategories();
            SearchCategories.Clear();
            CollectionExtensions.AddRange(SearchCategories, categories.Select(x => new SearchCategoryContext(x.First(), this, SelectionSources)));
        }

        /// <summary>
        ///     Converts matching records to be visualized by steps.
        /// </summary>
        private void UpdateClassicView(IEnumerable<RecordInfo> matches)
        {
            // The selector is created on the calling thread; the step swap is queued to the
            // dispatcher and not awaited, so Steps may still hold its old contents when this
            // method returns.
            var selector = ContextFactory.CreateMatchSelector(matches);

            DispatcherService.InvokeAsync(() =>
            {
                Steps.ForEach(x => x.Dispose());
                Steps.Clear();

                Steps.Add(selector);
            });
        }

        /// <summary>
        ///     Collects search categoriy groups from configured search tables.
        /// </summary>
        /// <returns>A collection of categories grouping by category names</returns>
        private IEnumerable<IGrouping<string, SearchCategory>> CollectSearchCategories()
        {
            var searchTables = StructuredTableProvider.SearchTables;
            return searchTables.SelectMany(x => x.SearchConfig.SearchCategories).GroupBy(x => x.Name).ToList();
        }

        /// <summary>
        ///     Invoked when selection has changed.
        /// </summary>
        private void OnSelectionSourceChanged(object sender, EventArgs e)
        {
            try
            {
                // True only when some source has at least one IFileable selected and no steps
                // exist yet; once a step chain is built, the flag turns false.
                IsElementSelected = SelectionSources.Any(x => x.SelectedElements.OfType<IFileable>().Any()) && Steps.Count == 0;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        ///     Invoked when selection is made.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            try
            {
                if (IsSelected)
                {
                    CleanUpSteps();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        ///     Clean up steps which were displayed but not followed through.
        /// </summary>
        private void CleanUpSteps()
        {
            // ToArray takes a snapshot first, because removing items from the live collection
            // while enumerating it would throw.
            var contexts = Steps.OfType<FilingFinalizer>().ToArray();
            contexts.ForEach(x =>
            {
                x.Dispose();
                Steps.Remove(x);
            });

            // After the finalizers are gone, the last record selector is asked to synthesize its
            // archiving processor again, with false as the argument.
            var selector = Steps.OfType<RecordSelectionStep>().LastOrDefault();

            if (selector != null)
            {
                selector.SynthesizeArchivingProcessor(false);
            }
        }

        private void SetFilingFinalizer(ISyncingFactory syncingFactory, out FilingFinalizer fil, TableInfo table = null)
        {
            // Without a table, a synchronisation processor is created. With one, the record comes
            // from PrimaryMaster, or from the active table when that is null, and the processor is
            // chained to the last step or a new empty root. Either way the finalizer is appended
            // to Steps.
            if (table == null)
            {
                fil = ContextFactory.CreateOlSynchronizationProcessor(syncingFactory);
            }
            else
            {
                var db = table.PrimaryMaster ?? StructuredTableProvider.SessionProvider.Application.ActiveTable;
                var rec = new RecordInfo(db);

                var selector = Steps.Count == 0 ? new RootSelectionStep(new List<RecordInfo>()) : Steps.Last();

                ContextFactory.SyncingFactory = syncingFactory;

                fil = ContextFactory.CreateArchivingProcessor(selector, rec, table);
            }

            Steps.Add(fil);
        }

        private void DisplayPositionError()
        {
            // Replaces any existing errors with a single one; the Errors handler would also set
            // Erroneous on the add.
            ActivityState = ActivityState.Erroneous;
            Errors.Clear();
            Errors.Add(new ErrorContext(new Exception("dude wrong table")));
        }

        public void RemoveStepsAfter(SelectionStep context)
        {
            // Trims from the end until the given step is last, unlinking both Previous and Next
            // before disposing. An unknown step is a no-op. Example: steps [A,B,C,D] with context
            // B gives index 1; D and then C are removed, leaving [A,B] with B.Next null.
            var index = Steps.IndexOf(context);
            if (index == -1) return;

            while (Steps.Count - 1 > index)
            {
                var last = Steps.Last();

                // Every removed step needs a non-null Previous here; steps after the given one are
                // expected to be linked to it.
                last.Previous.Next = null;
                last.Previous = null;

                last.Dispose();
                Steps.Remove(last);
            }
        }

        public void OnImportsSatisfied()
        {
            // MEF calls this once all imports are set, which is the earliest point where
            // SelectionSources and SessionProvider can be subscribed to.
            SelectionSources.ForEach(x => x.SelectionChanged += OnSelectionSourceChanged);
            SessionProvider.TableChanged += (sender, e) => OnTableChanged();
        }

        public void RestoreSettings()
        {
            try
            {
                // A missing property leaves the current values unchanged. Values are assigned
                // through the setters, so each actual change raises SettingsChanged, and
                // ShowHiddenRecords also refreshes the expanded selector.
                using (var releasePool = new ComReleasePool())
                {
                    var session = SessionProvider.Session;
                    var users = releasePool.Infuse(session.Users);
                    var owner = releasePool.Infuse(users.CurrentUser);
                    var properties = releasePool.Infuse(owner.PrivateProperties);

                    var isPresent = properties.IsItem(SETTINGS_PROPERTY_NAME);
                    if (!isPresent)
                    {
                        return;
                    }
                    var settings = properties[SETTINGS_PROPERTY_NAME].Value.ToString();
                    var serializer = new XmlSerializer(typeof(Settings));

                    using (var reader = new StringReader(settings))
                    {
                        var res = (Settings)serializer.Deserialize(reader);
                        DeleteAfterArchiving = res.DeleteAfterArchiving;
                        IsAutoPositionEnabled = res.IsAutoPositionEnabled;
                        // StoreMessageAsDocument is nullable in Settings; XML without it falls
                        // back to true.
                        StoreMessageAsDocument = res.StoreMessageAsDocument ?? true;
                        ShowHiddenRecords = res.ShowHiddenRecords;
                    }
                }
            }
            catch (Exception ex) when (ex is SerializationException || ex is InvalidOperationException)
            {
                Log.Error("error while loading settings", ex);
            }
        }

        public void StoreSettings()
        {
            try
            {
                // Only these four flags are persisted; mode, tenant and filter state are not.
                var settings = new Settings
                {
                    DeleteAfterArchiving = DeleteAfterArchiving,
                    IsAutoPositionEnabled = IsAutoPositionEnabled,
                    ShowHiddenRecords = ShowHiddenRecords,
                    StoreMessageAsDocument = StoreMessageAsDocument
                };

                var serializer = new XmlSerializer(typeof(Settings));
                using (var writer = new StringWriter())
                {
                    serializer.Serialize(writer, settings);
                    var result = writer.ToString();

                    using (var releasePool = new ComReleasePool())
                    {
                        var session = SessionProvider.Session;
                        var users = releasePool.Infuse(session.Users);
                        var owner = releasePool.Infuse(users.CurrentUser);
                        var properties = releasePool.Infuse(owner.PrivateProperties);

                        var isPresent = properties.IsItem(SETTINGS_PROPERTY_NAME);
                        // The property is created on first save and overwritten afterwards; any
                        // failure is logged and swallowed, so callers get no signal that saving
                        // failed.
                        if (!isPresent)
                        {
                            properties.Create(SETTINGS_PROPERTY_NAME, result);
                        }
                        else
                        {
                            properties[SETTINGS_PROPERTY_NAME].Value = result;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error("error while store settings", ex);
            }
        }
    }
}
