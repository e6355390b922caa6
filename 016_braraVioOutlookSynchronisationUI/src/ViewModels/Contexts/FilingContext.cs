/*
 * Implements the view-model context for the filing panel of an Outlook add-in that files and
 * archives items into a database application reached through COM interop. The filing workflow is
 * kept as an ordered list of selection steps, which other components extend through the
 * IStepComposer members. A mode (None, Search, Direct, Directer) decides which steps are built and
 * which flags the UI sees. Call InitializeAsync on the dispatcher thread before use: it snapshots
 * the table structure and builds search categories from it. Direct filing and Outlook
 * synchronisation add finalizer steps, and their filing command runs only when a storyboard is
 * assigned. Tenant display, the all-tenants flag and per-user settings are kept in step with the
 * foreground and background database sessions.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    #region

    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Windows.Media.Animation;
    using Common.Exceptions;
    using Common.Helpers.Extensions.BraraVio;
    using Common.Helpers.Extensions.System;
    using Common.Wrappers.Localization;
    using Interop.DbServer;
    using Models.Config.Settings;
    using Models.DTO.Results;
    using Models.DTO.Serialization;
    using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
    using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.BindableCollections.ObservableCollections;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
    using Application = Interop.Data.Application;

    #endregion

    /// <summary>
    /// The base SelectionObject supplies IsSelected and SelectionChanged, which drive step cleanup.
    /// Most setters return early when the value is unchanged, so their change events and
    /// notifications fire only on real transitions.
    /// </summary>
    internal sealed class FilingContext : SelectionObject, IStepComposer,
        IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>,
        IInitializable
    {
        #region Fields

        private readonly IInstanceFactory _factory;
        private readonly IDispatcherService _dispatcherService;
        private readonly ISessionProvider _sessionProvider;
        private readonly IStructuredTableProvider<SearchConfiguration, ImportConfiguration> _structuredTableProvider;
        private readonly IEnumerable<IElementSelectionSource> _selectionSources;
        private readonly ISearchMemory _searchMemory;
        private readonly IAddInSettings _settings;
        /// <summary>
        /// Only assigned false inside this type (connection loss), so a true value has to come
        /// through the public setter.
        /// </summary>
        private bool _isConnected;
        private bool _isInitialized;
        private bool _showHiddenRecords;
        /// <summary>
        /// Mirrored into the shared add-in settings object by its setter, like _showHiddenRecords.
        /// </summary>
        private bool _deleteAfterArchiving;
        private bool _isAutoPositionEnabled;
        /// <summary>
        /// Nullable so a stored setting can be absent; RestoreSettings maps a missing stored value
        /// to true.
        /// </summary>
        private bool? _storeMessageAsDocument;
        private bool _isElementSelected;
        private string _activeTenant;
        private bool _isTenantFilterActive;
        /// <summary>
        /// Holds the foreground session's all-tenants flag, captured by MatchActiveTenant before a
        /// synchronisation forces the flag on, so it can be put back afterwards.
        /// </summary>
        private bool _isShowRecordsForAllTenants;
        private ActivityState _activityState;
        private FilingMode _mode;
        /// <summary>
        /// Assigning this storyboard triggers any filing command armed by DirectStore or
        /// DirectFile.
        /// </summary>
        private Storyboard _fillingStoryBoard;
        /// <summary>
        /// Key of the per-user private property in the database session where filing settings are
        /// stored as XML.
        /// </summary>
        private const string SETTINGS_PROPERTY_NAME = "FilingSettings";

        #endregion

        #region Events

        public event EventHandler SettingsChanged;
        public event EventHandler ActivityStateChanged;
        public event EventHandler ConnectionStateChanged;
        public event EventHandler SelectedNodeChanged;
        public event EventHandler<ItemCollectionChangedEventArgs> ItemCollectionChanged;
        public event EventHandler ModeChanged;
        public event EventHandler TableChanged;

        #endregion

        #region Constructors

        /// <summary>
        /// Subscriptions set up here keep derived properties current: ShowActiveTenant depends on
        /// Steps.Count and CurrentSearchResults.Count, so changes to either collection re-notify
        /// it.
        /// </summary>
        public FilingContext(
            IDispatcherService dispatcherService,
            IStructuredTableProvider<SearchConfiguration, ImportConfiguration> structuredTableProvider,
            ISessionProvider sessionProvider,
            ISearchMemory searchMemory,
            IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration> contextFactory,
            IEnumerable<IElementSelectionSource> selectionSources,
            IInstanceFactory factory,
            IAddInSettings settings)
        {
            this.ContextFactory = contextFactory;
            this._settings = settings;
            this._factory = factory;
            this._dispatcherService = dispatcherService;
            this._structuredTableProvider = structuredTableProvider;
            this._sessionProvider = sessionProvider;
            this._searchMemory = searchMemory;
            this._selectionSources = selectionSources;
            this.SearchCategories = new ObservableCollection<ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();
            this.Steps = new ObservableCollection<ISelectionStep>();
            this.Steps.CollectionChanged += (sender, e) => { this.OnPropertyChanged(()=> this.ShowActiveTenant); };
            // The fast collections raise CollectionChangedExternally rather than normal
            // notifications, so the property itself is re-announced to make bindings re-read it.
            this.CurrentSearchResults = this._factory.Create<IFastObservableCollection<IRecordInfo<GroupInfo>>>();
            this.CurrentSearchResults.CollectionChangedExternally += (sender, e) =>
            {
                this.OnPropertyChanged(()=> this.CurrentSearchResults);
                this.OnPropertyChanged(()=> this.ShowActiveTenant);
            };

            this.CurrentSearchValues = this._factory.Create<IFastObservableCollection<string>>();
            this.CurrentSearchValues.CollectionChangedExternally +=
                (sender, e) => { this.OnPropertyChanged(()=> this.CurrentSearchValues); };

            this.Errors = new ObservableCollection<IErrorContext>();
            // Any change that leaves at least one error switches the context to the Error state;
            // emptying the list does not restore an earlier state.
            this.Errors.CollectionChanged += (sender, e) =>
            {
                if (this.Errors.Count > 0)
                {
                    this.ActivityState = ActivityState.Error;
                }
            };

            // Reacts to this context becoming selected by dropping finalizer steps left from
            // earlier filing.
            this.SelectionChanged += this.OnSelectionChanged;
        }

        #endregion

        #region Properties

        public IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration> ContextFactory { get; }
        public ObservableCollection<ISelectionStep> Steps { get; set; }
        public ObservableCollection<IErrorContext> Errors { get; set; }
        public ObservableCollection<ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>> SearchCategories { get; set; }
        public IFastObservableCollection<string> CurrentSearchValues { get; set; }
        public IFastObservableCollection<IRecordInfo<GroupInfo>> CurrentSearchResults { get; set; }

        /// <summary>
        /// Display name of the active tenant, written by MatchActiveTenant from the tenant's normal
        /// display name.
        /// </summary>
        public string ActiveTenant
        {
            get => this._activeTenant;
            set
            {
                if (this._activeTenant == value)
                {
                    return;
                }

                this._activeTenant = value;

                this.OnPropertyChanged(()=> this.ActiveTenant);
                this.OnPropertyChanged(()=> this.ShowActiveTenant);
            }
        }

        /// <summary>
        /// True only with a session, when the context is searching with at least one result or in
        /// Direct mode, at least one step exists and the session has more than one tenant. Because
        /// &amp;&amp; binds tighter than ||, Direct mode qualifies even with zero search results.
        /// Example: Search mode, 3 results, 1 step, 2 tenants gives true; the same with 1 tenant
        /// gives false.
        /// </summary>
        public bool ShowActiveTenant
        {
            get
            {
                if (this._sessionProvider?.Session == null)
                {
                    return false;
                }

                if (!(this.IsSearchMode && this.CurrentSearchResults.Count > 0 || this.Mode == FilingMode.Direct))
                {
                    return false;
                }

                using IComReleasePool pool = this._factory.Create<IComReleasePool>();
                Tenants adTenants = pool.Infuse(this._sessionProvider.Session.Tenants);
                return this.Steps.Count > 0 && adTenants.Count > 1;
            }
        }

        /// <summary>
        /// Every Is*Mode flag is computed from Mode, so the setter re-notifies all of them plus
        /// ShowActiveTenant before raising ModeChanged.
        /// </summary>
        public FilingMode Mode
        {
            get => this._mode;

            set
            {
                if (this._mode == value)
                {
                    return;
                }

                this._mode = value;
                this.OnPropertyChanged(()=> this.Mode);
                this.OnPropertyChanged(()=> this.ShowActiveTenant);
                this.OnPropertyChanged(()=> this.IsSearchMode);
                this.OnPropertyChanged(()=> this.IsNotDirectMode);
                this.OnPropertyChanged(()=> this.IsNotSearchMode);
                this.OnPropertyChanged(()=> this.IsDirectMode);
                this.OnPropertyChanged(()=> this.IsDirecterMode);
                this.OnPropertyChanged(()=> this.IsNotDirecterMode);
                this.OnModeChanged();
            }
        }

        public bool IsSearchMode => this.Mode == FilingMode.Search;

        public bool IsNotSearchMode => !this.IsSearchMode;

        public bool IsDirectMode => this.Mode == FilingMode.Direct;

        public bool IsNotDirectMode => !this.IsDirectMode;

        public bool IsDirecterMode => this.Mode == FilingMode.Directer;

        public bool IsNotDirecterMode => !this.IsDirecterMode;

        /// <summary>
        /// Besides storing the value, writes it to the shared settings, refreshes the expanded
        /// record step without awaiting it, and raises SettingsChanged.
        /// </summary>
        public bool ShowHiddenRecords
        {
            get => this._showHiddenRecords;
            set
            {
                if (this._showHiddenRecords == value)
                {
                    return;
                }

                this._showHiddenRecords = value;
                this._settings.ShowHiddenRecords = value;
                this.OnPropertyChanged(()=> this.ShowHiddenRecords);
                this.OnHiddenRecordsChanged();
                this.OnSettingsChanged();
            }
        }

        public bool DeleteAfterArchiving
        {
            get => this._deleteAfterArchiving;
            set
            {
                if (this._deleteAfterArchiving == value)
                {
                    return;
                }

                this._deleteAfterArchiving = value;
                this._settings.DeleteAfterArchiving = value;
                this.OnSettingsChanged();
                this.OnPropertyChanged(()=> this.DeleteAfterArchiving);
            }
        }

        /// <summary>
        /// Unlike the two settings above, this value is not written to the shared settings object;
        /// it reaches storage only through StoreSettings.
        /// </summary>
        public bool? StoreMessageAsDocument
        {
            get => this._storeMessageAsDocument;
            set
            {
                if (this._storeMessageAsDocument == value)
                {
                    return;
                }

                this._storeMessageAsDocument = value;
                this.OnSettingsChanged();
                this.OnPropertyChanged(()=> this.StoreMessageAsDocument);
            }
        }

        public bool IsAutoPositionEnabled
        {
            get => this._isAutoPositionEnabled;
            set
            {
                if (this._isAutoPositionEnabled == value)
                {
                    return;
                }

                this._isAutoPositionEnabled = value;
                this.OnSettingsChanged();
                this.OnPropertyChanged(()=> this.IsAutoPositionEnabled);
            }
        }

        public bool IsTenantFilterActive
        {
            get => this._isTenantFilterActive;
            set
            {
                if (this._isTenantFilterActive == value)
                {
                    return;
                }

                this._isTenantFilterActive = value;
                this.OnPropertyChanged(()=> this.IsTenantFilterActive);
            }
        }

        /// <summary>
        /// ActivityStateChanged is raised before the property notification, so event listeners see
        /// the new state first.
        /// </summary>
        public ActivityState ActivityState
        {
            get => this._activityState;
            set
            {
                if (this._activityState == value)
                {
                    return;
                }

                this._activityState = value;
                this.OnActivityStateChanged();
                this.OnPropertyChanged(()=> this.ActivityState);
            }
        }

        public bool IsInitialized
        {
            get => this._isInitialized;
            private set
            {
                if (this._isInitialized == value)
                {
                    return;
                }

                this._isInitialized = value;
                this.OnPropertyChanged(()=> this.IsInitialized);
            }
        }

        public bool IsConnected
        {
            get => this._isConnected;
            set
            {
                if (this._isConnected == value)
                {
                    return;
                }

                this._isConnected = value;
                this.OnConnectionStateChanged();
                this.OnPropertyChanged(()=> this.IsConnected);
                this.OnPropertyChanged(()=> this.IsNotConnected);
            }
        }

        public bool IsNotConnected => !this.IsConnected;

        public bool IsNoElementSelected => !this.IsElementSelected;

        public bool IsElementSelected
        {
            get => this._isElementSelected;
            set
            {
                if (this._isElementSelected == value)
                {
                    return;
                }

                this._isElementSelected = value;
                this.OnPropertyChanged(()=> this.IsElementSelected);
                this.OnPropertyChanged(()=> this.IsNoElementSelected);
            }
        }

        /// <summary>
        /// Compared by reference, so assigning the same storyboard instance again raises no
        /// notification and does not trigger an armed filing command.
        /// </summary>
        public Storyboard FillingStoryBoard
        {
            get => this._fillingStoryBoard;
            set
            {
                if (ReferenceEquals(this._fillingStoryBoard, value))
                {
                    return;
                }
                this._fillingStoryBoard = value;
                this.OnPropertyChanged(nameof(FillingStoryBoard));
            }
        }

        #endregion

        #region Methods

        public void OnActivityStateChanged()
        {
            this.ActivityStateChanged?.Invoke(this, EventArgs.Empty);
        }

        public void OnModeChanged()
        {
            this.ModeChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Disposes each step before clearing so step resources are released, then leaves filing
        /// mode.
        /// </summary>
        public void ResetMode()
        {
            this.Steps.ForEach(x => x.Dispose());
            this.Steps.Clear();
            this.Mode = FilingMode.None;
        }

        /// <summary>
        /// Starts a fresh direct-filing chain: old steps are disposed, the tenant state is synced,
        /// and a selection tracker over the import root tables becomes the first step.
        /// </summary>
        public void SwitchToDirectMode()
        {
            this.Steps.ForEach(x => x.Dispose());
            this.Steps.Clear();
            this.Mode = FilingMode.Direct;
            this.MatchActiveTenant();

            var rootTables = this._structuredTableProvider.GetImportRootTables();
            Steps.Add(this.ContextFactory.CreateSelectionTracker(rootTables, this));
        }

        /// <summary>
        /// Same disposal as ResetMode but keeps the current mode and tolerates a null Steps
        /// collection.
        /// </summary>
        public void ClearSteps()
        {
            if (this.Steps == null)
            {
                return;
            }

            this.Steps.ForEach(x => x.Dispose());
            this.Steps.Clear();
        }

        /// <summary>
        /// Probes the COM application by reading its Version; a missing application or a throwing
        /// call marks the context disconnected. A successful probe returns true without setting
        /// IsConnected, and after a failure the method returns the now-false IsConnected.
        /// </summary>
        public bool CheckValidConnection()
        {
            try
            {
                if (this._sessionProvider.Application == null)
                {
                    this.IsConnected = false;
                    return false;
                }

                _ = this._sessionProvider.Application.Version;
                return true;
            }
            catch (Exception)
            {
                this.IsConnected = false;
            }

            return this.IsConnected;
        }

        /// <summary>
        /// Order matters: the state is Preparing while the snapshot is taken, and search categories
        /// are built from the provider's search tables only afterwards. If the snapshot throws,
        /// IsInitialized stays false and the state stays Preparing.
        /// </summary>
        public async Task InitializeAsync(IExecutionTimer timer)
        {
            // Must run on the UI dispatcher thread because it changes bound collections and
            // properties.
            this._dispatcherService.AssertDispatcherThread();

            if (!this.CheckValidConnection())
            {
                throw new InvalidOperationException();
            }

            this.IsInitialized = false;
            this.ActivityState = ActivityState.Preparing;

            await this.TakeSnapshotAsync(timer);
            this.LoadSearchCategories();

            this.ActivityState = ActivityState.Ready;
            this.IsInitialized = true;
        }

        /// <summary>
        /// Adds an archiving finalizer for the table to Steps and arms a one-shot handler: the next
        /// change of FillingStoryBoard executes the finalizer's filing command with that
        /// storyboard, then unsubscribes.
        /// </summary>
        public void DirectStore(ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            this.MatchActiveTenant();
            this.SetFilingFinalizer(out var fil, table);

            void Ev(object sender, PropertyChangedEventArgs e)
            {
                if (e.PropertyName != nameof(this.FillingStoryBoard))
                {
                    return;
                }

                this.PropertyChanged -= Ev;
                fil.FilingCommand.Execute(this.FillingStoryBoard);
            }

            this.PropertyChanged += Ev;
        }

        /// <summary>
        /// Synchronises an Outlook item while temporarily showing records of all tenants. The first
        /// MatchActiveTenant call saves the foreground all-tenants flag and forces the background
        /// flag on. After the sync, the presenter's completion task is awaited, and the saved flag
        /// is written back to both sessions. That restore runs only when both awaits complete. The
        /// processor is not added to Steps and is disposed in every case.
        /// </summary>
        public async Task<object> OlSynchronizationProcAsync(ISyncable syncable)
        {
            // Created before synchronising so its TaskCompletionSource exists when the sync
            // completes it; the awaited result is what this method returns.
            INotifyIconPresenter notifyIconPresenter = this._factory.Create<INotifyIconPresenter>();
            this.MatchActiveTenant(true);
            // Drops earlier finalizers that have no master record before a new synchronisation
            // processor is created.
            this.RemoveSyncOnlyFinalizers();
            var fil = this.ContextFactory.CreateOlSynchronizationProcessor();

            try
            {
                await fil.OnOlSynchronizationProc(syncable);

                var result = await notifyIconPresenter.TaskCompletionSource.Task;
                this.MatchActiveTenant(this._isShowRecordsForAllTenants, true);
                return result;
            }
            finally
            {
                fil.Dispose();
            }
        }

        /// <summary>
        /// Finds the import table matching the active table, or orgTableName when one is given and
        /// differs. Example: active table "Y" with orgTableName "X" looks up "X"; a null
        /// orgTableName looks up "Y". Returns null when there is no active table, no match, no
        /// intersection entry, the table is not an import table or has no import config, or
        /// elementDataType is not among its import types.
        /// </summary>
        public ITableInfo<SearchConfiguration, ImportConfiguration> GetCurrentImportTable(string elementDataType, string orgTableName)
        {
            Table eventTable = this._structuredTableProvider.SessionProvider.Application.ActiveTable;

            IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> existingTables = this._structuredTableProvider.Tables;

            if (eventTable == null)
            {
                return null;
            }

            var evTableName = eventTable.Name;

            if (orgTableName != null && orgTableName != evTableName)
            {
                evTableName = orgTableName;
            }       

            ITableInfo<SearchConfiguration, ImportConfiguration> tblInfo = null;
            // The loop does not stop at the first hit, so when several tables share the name, the
            // last one wins.
            foreach (ITableInfo<SearchConfiguration, ImportConfiguration> existingTable in existingTables)
            {
                if (existingTable.Name == evTableName)
                {
                    tblInfo = existingTable;
                }
            }

            if (tblInfo == null)
            {
                return null;
            }

            if (!this._structuredTableProvider.TryFindIntersection(tblInfo.Name, out ITableInfo<SearchConfiguration, ImportConfiguration> intr))
            {
                return null;
            }

            if (!tblInfo.IsImportTable || tblInfo.ImportConfig == null)
            {
                return null;
            }

            // The type filter is case-insensitive under the invariant culture, so "Mail" matches
            // "MAIL"; a null or empty elementDataType skips the filter.
            if (!string.IsNullOrEmpty(elementDataType))
            {
                if (tblInfo.ImportConfig.ImportTypes.All(x => !string.Equals(x.DataType, elementDataType, StringComparison.InvariantCultureIgnoreCase)))
                {
                    return null;
                }
            }

            return tblInfo;
        }

        /// <summary>
        /// Works like DirectStore but always builds an archiving processor. With no steps it chains
        /// to a fresh root selector initialized with null; otherwise it chains to the last step.
        /// The master record is built for the given table, which must not be null.
        /// </summary>
        public void DirectFile(ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            using IComReleasePool pool = this._factory.Create<IComReleasePool>();
            this.MatchActiveTenant();
            IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> fil = null;
            IRecordInfo<GroupInfo> masterRecord = this.CreateLiveMasterRecord(table, pool);
            if (this.Steps.Count == 0)
            {
                IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> selector = this._factory.Create<IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>();
                selector.Init(null);
                fil = this.ContextFactory.CreateArchivingProcessor(selector, masterRecord, table);
            }
            else
            {
                fil = this.ContextFactory.CreateArchivingProcessor(this.Steps.Last(), masterRecord, table);
            }

            this.Steps.Add(fil);

            void Ev(object sender, PropertyChangedEventArgs e)
            {
                if (e.PropertyName != nameof(this.FillingStoryBoard))
                {
                    return;
                }

                this.PropertyChanged -= Ev;
                fil.FilingCommand.Execute(this.FillingStoryBoard);
            }

            this.PropertyChanged += Ev;
        }

        /// <summary>
        /// Re-runs the last remembered search, if any. It does nothing without a valid connection
        /// or in Direct mode, where steps come from direct filing rather than a search.
        /// </summary>
        public void Refresh()
        {
            if (!this.CheckValidConnection())
            {
                return;
            }

            if (this.IsDirectMode)
            {
                return;
            }

            this._searchMemory.LastSearchCommand?.Execute(null);
        }

        public void OnSelectedNodeChanged(EventArgs e)
        {
            this.SelectedNodeChanged?.Invoke(this, e);
        }

        /// <summary>
        /// Syncs the all-tenants flag and the active tenant from the foreground session to the
        /// background session. With a value and isSetInitialValue false: the foreground flag is
        /// saved and the value is applied to the background only. With a value and
        /// isSetInitialValue true: the value is applied to the foreground and copied to the
        /// background. Without a value: the foreground flag is copied to the background.
        /// </summary>
        public void MatchActiveTenant(bool? isShowRecordsForAllTenants = null, bool isSetInitialValue = false)
        {
            using IComReleasePool pool = this._factory.Create<IComReleasePool>();

            Tables backGroundTables = pool.Infuse(this._sessionProvider.BackgroundSession.Tables);
            Tables tables = pool.Infuse(this._sessionProvider.Session.Tables);

            if (isShowRecordsForAllTenants != null && !isSetInitialValue)
            {
                this._isShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
                backGroundTables.ShowRecordsForAllTenants = isShowRecordsForAllTenants.Value;
            }
            else if (isShowRecordsForAllTenants != null && isSetInitialValue)
            {
                tables.ShowRecordsForAllTenants = isShowRecordsForAllTenants.Value;
                backGroundTables.ShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
            }
            else
            {
                backGroundTables.ShowRecordsForAllTenants = tables.ShowRecordsForAllTenants;
            }

            // The tenant filter counts as active whenever the foreground session is not showing
            // records for all tenants.
            this.IsTenantFilterActive = !tables.ShowRecordsForAllTenants;
            Tenant backGroundActiveTenant = pool.Infuse(backGroundTables.ActiveTenant);
            Tenant activeTenant = pool.Infuse(tables.ActiveTenant);
            // Tenants are matched by Name. When the two sessions already agree, only the display
            // name is refreshed.
            if (string.Equals(backGroundActiveTenant.Name, activeTenant.Name))
            {
                this.ActiveTenant = activeTenant[OrgDbDisplayNameEnum.orgDbDisplayNormal];
                return;
            }

            Tenants backgroundTenants = pool.Infuse(this._sessionProvider.BackgroundSession.Tenants);
            // First throws InvalidOperationException if the background session has no tenant with
            // the foreground tenant's name.
            Tenant tenant = pool.Infuse(backgroundTenants.OfType<Tenant>()
                                                         .First(x => x.Name == activeTenant.Name));
            this._sessionProvider.BackgroundSession.Tables.ActiveTenant = tenant;

            this.ActiveTenant = tenant[OrgDbDisplayNameEnum.orgDbDisplayNormal];
        }

        /// <summary>
        /// Shows the matches as a new step chain through UpdateClassicView.
        /// </summary>
        public void VisualizeSearchResults(IEnumerable<IRecordInfo<GroupInfo>> matches, IEnumerable<IFileable> elements)
        {
            this.UpdateClassicView(matches);
        }

        /// <summary>
        /// Uses the application's Database, not the session provider's Session. If the record's OID
        /// is not found in its table, nothing is shown or activated.
        /// </summary>
        public void FocusRecord(IRecordInfo<GroupInfo> record)
        {
            using IComReleasePool pool = this._factory.Create<IComReleasePool>();

            Application app = this._sessionProvider.Application;
            Tables tables = pool.Infuse(app.Database.Tables);
            Table table = pool.Infuse(tables[record.TableName]);
            if (!table.FindOid(record.RecordOid, OrgDbNavEnum.orgDbNavActive))
            {
                return;
            }

            app.ShowTable(table);
            app.SetActiveWindow();
        }

        public void NotifyItemCollectionChanged(ItemCollectionChangedEventArgs e)
        {
            this.ItemCollectionChanged?.Invoke(this, e);
        }

        private void OnTableChanged()
        {
            this.TableChanged?.Invoke(this, EventArgs.Empty);
        }

        // ReSharper disable once AsyncVoidMethod
        private async void OnHiddenRecordsChanged()
        {
            try
            {
                await this.RefreshActiveSelectorAsync();
            }
            catch (Exception)
            {
                // ignored
            }
        }

        private void OnSettingsChanged()
        {
            this.SettingsChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnConnectionStateChanged()
        {
            this.ConnectionStateChanged?.Invoke(this, EventArgs.Empty);
        }

        private async Task TakeSnapshotAsync(IExecutionTimer timer)
        {
            await this._structuredTableProvider.TakeSnapshot(timer);
        }

        /// <summary>
        /// Refreshes only the first expanded record selection step; if none is expanded, nothing
        /// happens.
        /// </summary>
        private async Task RefreshActiveSelectorAsync()
        {
            IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> selStep = this.Steps.OfType<IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>()
                .FirstOrDefault(x => x.IsExpanded);

            if (selStep != null)
            {
                await selStep.RefreshAsync();
            }
        }

        /// <summary>
        /// Rebuilds SearchCategories from scratch. Categories are grouped by name across all search
        /// tables and only the first of each group gets a context, so a name used by several tables
        /// yields a single entry.
        /// </summary>
        private void LoadSearchCategories()
        {
            this._dispatcherService.AssertDispatcherThread();

            IEnumerable<IGrouping<string, SearchCategory>> result = this.CollectSearchCategories();

            this.SearchCategories.Clear();

            this.SearchCategories.AddRange(result.Select(x =>
            {
                ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> sc = this._factory.Create<ISearchCategoryContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();
                sc.Init(x.First(), this, this._selectionSources);
                return sc;
            }));
        }

        /// <summary>
        /// The selector is built on the calling thread, but the step replacement is queued to the
        /// dispatcher and not awaited, so Steps may still hold the old chain when this method
        /// returns.
        /// </summary>
        private void UpdateClassicView(IEnumerable<IRecordInfo<GroupInfo>> matches)
        {
            IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> selector = this.ContextFactory.CreateMatchSelector(matches, this);
            this._dispatcherService.InvokeAsync(() =>
            {
                this.Steps.ForEach(x => x.Dispose());
                this.Steps.Clear();
                this.Steps.Add(selector);
            });
        }

        private IEnumerable<IGrouping<string, SearchCategory>> CollectSearchCategories()
        {
            // ToList materializes the grouping once, so SearchTables is enumerated a single time.
            return this._structuredTableProvider.SearchTables.SelectMany(x => x.SearchConfig.SearchCategories)
                       .GroupBy(x => x.Name)
                       .ToList();
        }

        /// <summary>
        /// An element counts as selected only when some source has at least one IFileable selected
        /// and no filing steps exist yet; errors from reading the sources are swallowed.
        /// </summary>
        private void OnSelectionSourceChanged(object sender, EventArgs e)
        {
            try
            {
                this.IsElementSelected = this._selectionSources.Any(x => x.SelectedElements.OfType<IFileable>().Any())
                                         && this.Steps.Count == 0;
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <summary>
        /// Fires on both selection and deselection; cleanup runs only when the context becomes
        /// selected.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.IsSelected)
                {
                    this.CleanUpSteps();
                }
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <summary>
        /// ToArray snapshots the finalizers first, because removing from Steps while enumerating it
        /// would throw. Afterwards the last record selection step rebuilds its archiving processor,
        /// passing false.
        /// </summary>
        private void CleanUpSteps()
        {
            this.Steps.OfType<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>()
                .ToArray()
                .ForEach(x =>
                {
                    x.Dispose();
                    this.Steps.Remove(x);
                });

            this.Steps.OfType<IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>()
                .LastOrDefault()?.SynthesizeArchivingProcessor(false);
        }

        /// <summary>
        /// A null table creates a synchronisation processor with no previous step; otherwise an
        /// archiving processor is chained to the last step, or to a new root selector when Steps is
        /// empty. Either way the finalizer is appended to Steps.
        /// </summary>
        private void SetFilingFinalizer(out IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> fil, ITableInfo<SearchConfiguration, ImportConfiguration> table = null)
        {
            if (table == null)
            {
                fil = this.ContextFactory.CreateOlSynchronizationProcessor();
            }
            else
            {
                using IComReleasePool pool = this._factory.Create<IComReleasePool>();
                IRecordInfo<GroupInfo> masterRecord = this.CreateLiveMasterRecord(table, pool);
                IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> selector = this._factory.Create<IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>();
                selector.Init(null);
                ISelectionStep previousStep = this.Steps.Count == 0 ? selector : this.Steps.Last();
                fil = this.ContextFactory.CreateArchivingProcessor(previousStep, masterRecord, table);
            }

            this.Steps.Add(fil);
        }

        /// <summary>
        /// Builds the master record for filing into the given table. A table without master tables
        /// gets a surrogate record built from the table itself. A table with master tables must
        /// have a primary master, or InvalidOperationException is thrown. The record is then
        /// initialized from the master's label and type parser requests.
        /// </summary>
        private IRecordInfo<GroupInfo> CreateLiveMasterRecord(ITableInfo<SearchConfiguration, ImportConfiguration> table, IComReleasePool pool)
        {
            if (table == null)
            {
                throw new ArgumentNullException(nameof(table));
            }

            Tables tables = pool.Infuse(this._sessionProvider.Session.Tables);
            Table tbl = pool.Infuse(tables[table.Name]);
            bool isMaster = tbl.MasterTables;
            Table masterTbl = pool.Infuse(tbl.PrimaryMaster);

            if (!isMaster)
            {
                return this.CreateEmptyRecordSurrogate(tbl, pool);
            }

            if (masterTbl == null)
            {
                throw new InvalidOperationException("Für die Tabelle '" + table.Name + "' konnte keine Mastertabelle ermittelt werden.");
            }

            ParserRequest prqName = pool.Infuse(masterTbl.GetRecordLabelPrq());
            ParserRequest prqType = pool.Infuse(masterTbl.GetRecordTypePrq("Datensatz"));
            IRecordInfo<GroupInfo> rec = this._factory.Create<IRecordInfo<GroupInfo>>();
            rec.Init(masterTbl, prqName, prqType);

            return rec;
        }

        /// <summary>
        /// The surrogate carries the evaluated record-type label, the table name and the
        /// no-root-record expression instead of a real record.
        /// </summary>
        private IRecordInfo<GroupInfo> CreateEmptyRecordSurrogate(Table table, IComReleasePool pool)
        {
            ParserRequest prqType = pool.Infuse(table.GetRecordTypePrq("Datensatz"));
            IRecordInfo<GroupInfo> rec = this._factory.Create<IRecordInfo<GroupInfo>>();
            rec.ItemName = prqType.Evaluate() as string;
            rec.ItemExpression = ResourcesDecoder.NoRootRecord;
            rec.TableName = table.Name;
            rec.RecordOid = string.Empty;
            return rec;
        }

        /// <summary>
        /// Finalizers without a master record are the ones created for synchronisation, since
        /// archiving finalizers always receive one. Each is disposed and taken out of Steps.
        /// </summary>
        private void RemoveSyncOnlyFinalizers()
        {
            IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>[] toRemove = this.Steps.OfType<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>()
            .Where(x => x.MasterRecord == null).ToArray();
            foreach (IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> fil in toRemove)
            {
                fil.Dispose();
                this.Steps.Remove(fil);
            }            
        }

        /// <summary>
        /// Clearing and then adding keeps exactly one error in the list; the Errors handler also
        /// sets the Error state again on the add.
        /// </summary>
        private void DisplayPositionError()
        {
            this.ActivityState = ActivityState.Error;
            this.Errors.Clear();
            var err = this._factory.Create<IErrorContext>();
            var ex = this._factory.Create<IOrgException>();
            ex.Init("dude wrong position");
            err.Exception = ex;
            this.Errors.Add(err);
        }


        /// <summary>
        /// Explicit implementations expose the observable collections through IList, so steps
        /// composed by other components still raise the notifications wired in the constructor.
        /// </summary>
        IList<ISelectionStep> IStepComposer.Steps => this.Steps;
        IList<IErrorContext> IStepComposer.Errors => this.Errors;


        #endregion

        /// <summary>
        /// Removes every step after the given one, from the end backwards, unlinking each from its
        /// predecessor before disposal. Example: steps [A,B,C,D] with B at index 1 removes D, then
        /// C, leaving [A,B]. A step not in the list changes nothing.
        /// </summary>
        public void RemoveStepsAfter(ISelectionStep context)
        {
            int index = this.Steps.IndexOf(context);
            if (index == -1)
            {
                return;
            }

            while (this.Steps.Count - 1 > index)
            {
                ISelectionStep last = this.Steps.Last();
                last.Previous.Next = null;
                last.Previous = null;
                last.Dispose();
                this.Steps.Remove(last);
            }
        }

        /// <summary>
        /// Handlers are only added here, never removed; each call adds another subscription to the
        /// selection sources and the session provider.
        /// </summary>
        public void Initialize()
        {
            this._selectionSources.ForEach(x => { x.SelectionChanged += this.OnSelectionSourceChanged; });
            this._sessionProvider.TableChanged += (sender, e) => { this.OnTableChanged(); };
        }

        /// <summary>
        /// Loads the XML-serialized settings from the current user's private properties and applies
        /// them through the property setters. This raises SettingsChanged for each changed value,
        /// and a changed ShowHiddenRecords also refreshes the selector. A missing property leaves
        /// everything unchanged. Only serialization and invalid-operation errors are swallowed,
        /// which covers malformed XML, since XmlSerializer reports it as InvalidOperationException.
        /// </summary>
        public void RestoreSettings()
        {
            try
            {
                using IComReleasePool pool = this._factory.Create<IComReleasePool>();

                Database db = this._sessionProvider.Session;

                Users users = pool.Infuse(db.Users);
                User currentUser = pool.Infuse(users.CurrentUser);

                Properties properties = pool.Infuse(currentUser.PrivateProperties);

                if (!properties.IsItem(SETTINGS_PROPERTY_NAME))
                {
                    return;
                }

                string xmlData = properties[SETTINGS_PROPERTY_NAME].Value.ToString();
                var bf = new System.Xml.Serialization.XmlSerializer(typeof(AddInSettings));
                using var sr = new System.IO.StringReader(xmlData);
                var settings = (AddInSettings)bf.Deserialize(sr);
                this.DeleteAfterArchiving = settings.DeleteAfterArchiving;
                this.IsAutoPositionEnabled = settings.IsAutoPositionEnabled;
                // A stored null means the value was never saved, so storing as a document defaults
                // to true.
                this.StoreMessageAsDocument = settings.StoreMessageAsDocument ?? true;
                this.ShowHiddenRecords = settings.ShowHiddenRecords;
            }
            catch (Exception ex) when (ex is System.Runtime.Serialization.SerializationException || ex is InvalidOperationException)
            {
                // ignored
            }
        }

        /// <summary>
        /// Serializes the four settings to XML and writes them to the current user's private
        /// property, creating the property on first save and overwriting it afterwards. Any failure
        /// is swallowed, so a failed save leaves the earlier stored value in place.
        /// </summary>
        public void StoreSettings()
        {
            try
            {

                var settings = new AddInSettings
                {
                    DeleteAfterArchiving = this.DeleteAfterArchiving,
                    IsAutoPositionEnabled = this.IsAutoPositionEnabled,
                    ShowHiddenRecords = this.ShowHiddenRecords,
                    StoreMessageAsDocument = this.StoreMessageAsDocument
                };
                var bf = new System.Xml.Serialization.XmlSerializer(typeof(AddInSettings));
                using var sw = new System.IO.StringWriter();
                bf.Serialize(sw, settings);
                var serializedObject = sw.ToString();
                using IComReleasePool pool = this._factory.Create<IComReleasePool>();
                Database db = this._sessionProvider.Session;

                Users users = pool.Infuse(db.Users);
                User currentUser = pool.Infuse(users.CurrentUser);

                Properties properties = pool.Infuse(currentUser.PrivateProperties);
                if (!properties.IsItem(SETTINGS_PROPERTY_NAME))
                {
                    properties.Create(SETTINGS_PROPERTY_NAME, serializedObject);
                }
                else
                {
                    properties[SETTINGS_PROPERTY_NAME].Value = serializedObject;
                }
            }
            catch (Exception)
            {
                // ignored
            }
        }
    }
}
