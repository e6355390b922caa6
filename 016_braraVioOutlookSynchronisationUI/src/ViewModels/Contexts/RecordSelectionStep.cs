/*
 * Lists the records of one database table for the user to pick from, as one step in a chain of
 * selection steps held by ClassicView.Steps. Init must run first: it pops the current table off a
 * shared table stack, builds the commands and links the step to its predecessor. Records load on a
 * background thread, either from cached child records or through COM objects held in a release
 * pool. When the user picks a record, OnSelectionChanged trims the later steps. It then appends
 * either a new selector for the next table on the stack or an archiving processor. The table stack
 * is changed by Init, by SynthesizeNextStepAsync and by the next step, which receives a clone.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    /// <summary>
    /// Represents a generic record selection step based on a composite record type.
    /// </summary>
    internal sealed class RecordSelectionStep : SelectionStep, IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>
    {
        #region Fields (12)

        /// <summary>
        /// Creates the commands, record selections, record infos and COM release pools used by this
        /// step.
        /// </summary>
        private readonly IInstanceFactory _factory;
        private bool _hasRecords;
        private bool _canStartArchiving;
        private bool _isLoading;
        /// <summary>
        /// An empty value makes LoadResultsAsync list top-level records, those without a parent;
        /// otherwise it lists only the children of this OID.
        /// </summary>
        private string _parentRecordOid;
        private IRecordInfo<GroupInfo> _masterRecord;
        /// <summary>
        /// Holds the master record when it belongs to this step's own table. SyncAsync uses it once
        /// to show and preselect that record, then clears it.
        /// </summary>
        private IRecordInfo<GroupInfo> _masterSelectedRecord;
        /// <summary>
        /// After Init pops the current table, the top of this stack is the next table to select
        /// from.
        /// </summary>
        private Stack<ITableInfo<SearchConfiguration, ImportConfiguration>> _tableStack;
        private ITableInfo<SearchConfiguration, ImportConfiguration> _tableInfo;
        private readonly System.Collections.ObjectModel.ObservableCollection<IRecordSelection<GroupInfo>> _records;
        /// <summary>
        /// Records with a non-empty parent OID. LoadResultsAsync replaces this list on each load,
        /// and the list is handed to every record selection.
        /// </summary>
        private IList<IRecordInfo<GroupInfo>> _childRecords;
        private IRecordSelection<GroupInfo> _selectedRecord;

        #endregion Fields
        #region Constructors (1)

        public RecordSelectionStep(IInstanceFactory factory, IFocusRecordCommand focusRecordCommand)
        {
            _factory = factory;
            _records = new System.Collections.ObjectModel.ObservableCollection<IRecordSelection<GroupInfo>>();
            FocusRecordCommand = focusRecordCommand;
            // Keeps HasRecords in step with the collection, so clearing it or adding to it updates
            // the view.
            _records.CollectionChanged += OnRecordsCollectionChanged;
        }

        #endregion Constructors
        #region Events (3)

        /// <summary>
        /// Occurs when the selection has changed.
        /// </summary>
        public event EventHandler SelectionChanged;

        /// <summary>
        /// Occurs when the can create record status has changed.
        /// </summary>
        public event EventHandler CanCreateRecordChanged;

        /// <summary>Occurs, wenn Can Focus Changed eintritt.</summary>
        public event EventHandler CanFocusChanged;

        #endregion Events
        #region Properties (23)

        /// <summary>
        /// Gets the selection factory.
        /// </summary>
        public IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration> ContextFactory { get; set; }

        /// <summary>
        /// Gets the result records of the search expression.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<IRecordSelection<GroupInfo>> Records => _records;

        /// <summary>Der create Record command.</summary>
        public ICreateRecordCommand<GroupInfo, SearchConfiguration, ImportConfiguration> CreateRecordCommand { get; private set; }

        /// <inheritdoc />
        public IFocusRecordCommand FocusRecordCommand { get; private set; }

        /// <inheritdoc />
        public IRelayCommand RefreshCommand { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether there are any records.
        /// </summary>
        public bool HasRecords
        {
            get => _hasRecords;
            set
            {
                // The equality check stops repeated notifications for HasRecords and its inverse
                // HasNoRecords.
                if (_hasRecords == value) return;
                _hasRecords = value;
                OnPropertyChanged(() => HasRecords);
                OnPropertyChanged(() => HasNoRecords);
            }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="HasRecords"/> property is <c>false</c>.
        /// </summary>
        public bool HasNoRecords => !HasRecords;

        /// <summary>
        /// Die IO settings.
        /// </summary>
        public IAddInSettings Settings { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether records are being loaded.
        /// </summary>
        public bool IsLoading
        {
            get => _isLoading;
            set
            {
                if (_isLoading == value) return;
                _isLoading = value;
                OnPropertyChanged(() => IsLoading);
                OnPropertyChanged(() => IsNotLoading);
                // RefreshCommand is created in Init, so IsLoading must not change before Init has
                // run.
                RefreshCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="IsLoading"/> property is <c>false</c>.
        /// </summary>
        public bool IsNotLoading => !IsLoading;

        /// <summary>
        /// Gets or sets a value indicating whether archiving can be started.
        /// </summary>
        public bool CanStartArchiving
        {
            get => _canStartArchiving;
            set
            {
                if (_canStartArchiving == value) return;
                _canStartArchiving = value;
                OnPropertyChanged(() => CanStartArchiving);
            }
        }

        /// <inheritdoc />
        public IStepComposer ClassicView { get; set; }

        /// <summary>
        /// Gets the prefix shown before the selected record.
        /// </summary>
        public string SelectedRecordPrefix => _selectedRecord != null ? $"{_selectedRecord.RecordInfo.ItemName}: " : string.Empty;

        /// <summary>
        /// Gets a textual representation of the selected record.
        /// </summary>
        public string SelectedRecordText => _selectedRecord != null ? _selectedRecord.ItemExpression : $"{_tableInfo.ItemName} auswählen ...";

        /// <summary>
        /// Gets or sets the selected record.
        /// </summary>
        public IRecordSelection<GroupInfo> SelectedRecord
        {
            get => _selectedRecord;
            set
            {
                if (_selectedRecord == value) return;
                _selectedRecord = value;
                OnPropertyChanged(() => SelectedRecord);
                OnPropertyChanged(() => SelectedRecordText);
                OnPropertyChanged(() => SelectedRecordPrefix);
                // OnSelectionChanged is async void, so this setter returns before the next step
                // has finished loading its records.
                OnSelectionChanged();
            }
        }

        /// <summary>
        /// Gets the master record.
        /// </summary>
        public IRecordInfo<GroupInfo> MasterRecord => _masterRecord;

        /// <summary>
        /// Gets the table information for this context.
        /// </summary>
        public ITableInfo<SearchConfiguration, ImportConfiguration> Table => _tableInfo;

        /// <summary>Gets the can create record callback.</summary>
        /// <value>The can create record callback.</value>
        public Func<bool> CanCreateRecordCallback => () => !IsDisabled;

        /// <summary>Gets the can focus callback.</summary>
        public Func<bool> CanFocusCallback => () => SelectedRecord != null;

        /// <summary>Gets the OID of the selected record.</summary>
        public string RecordOid => SelectedRecord.RecordOid;

        /// <summary>Gets the focus table.</summary>
        public string FocusTable => SelectedRecord.FocusTable;

        /// <inheritdoc />
        public ISessionProvider SessionProvider { get; set; }

        /// <summary>
        /// Die Helferklasse für den Dispatcher.
        /// </summary>
        public IDispatcherService DispatcherService { get; set; }

        #endregion Properties
        #region Methods (14)

        // Public Methods (6) 

        /// <summary>
        /// Generic method to initialize an record selection instance.
        /// </summary>
        /// <param name="predecessor">The predecessor selection step.</param>
        /// <param name="masterRecord">The master record of this selection.</param>
        /// <param name="tableStack">The identified tables. The first item identifies the current table.</param>
        /// <param name="childRecords">The identified child records of the corresponding master record.</param>
        public void Init(ISelectionStep predecessor, IRecordInfo<GroupInfo> masterRecord, Stack<ITableInfo<SearchConfiguration, ImportConfiguration>> tableStack, IList<IRecordInfo<GroupInfo>> childRecords = null)
        {
            // childRecords, when given and not empty, turn this step into a list of the master
            // record's children.
            _masterRecord = masterRecord;
            _tableStack = tableStack;
            // Popping removes this step's own table, leaving the next table on top for
            // SynthesizeArchivingProcessor and SynthesizeNextStepAsync.
            _tableInfo = tableStack.Pop();
            if (childRecords != null && childRecords.Count > 0)
            {
                _childRecords = childRecords;
                _parentRecordOid = _masterRecord.RecordOid;
            }
            else
            {
                // Without child records, the step lists top-level records; if the master belongs
                // to this table, it is kept for preselection in SyncAsync.
                if (_tableInfo.Name == _masterRecord.TableName)
                    _masterSelectedRecord = _masterRecord;
                _parentRecordOid = string.Empty;
            }

            // Commands are created only after the fields above are set, because Init(this) hands
            // them this step.
            var createRecordCommand = _factory.Create<ICreateRecordCommand<GroupInfo, SearchConfiguration, ImportConfiguration>>();
            createRecordCommand.Init(this);
            CreateRecordCommand = createRecordCommand;
            FocusRecordCommand.FocusableObject = this;
            RefreshCommand = new RelayCommand
            {
                CanExecuteCallback = x => IsNotLoading,
                ExecuteCallback = async x => await RefreshAsync()
            };

            // Links the step into the chain in both directions, so predecessor must not be null.
            Previous = predecessor;
            Previous.Next = this;
        }

        /// <summary>
        /// Refreshes this instance.
        /// </summary>
        public async Task RefreshAsync()
        {
            // Clearing raises CollectionChanged, which sets HasRecords to false before the reload.
            Records.Clear();
            OnPropertyChanged(() => Records);
            await SyncAsync();
        }

        /// <summary>
        /// Synthesizes the filing instance.
        /// </summary>
        /// <param name="afterFilling">if set to <c>true</c> [after filling].</param>
        public void SynthesizeArchivingProcessor(bool afterFilling = false)
        {
            // ElementAt(0) on a Stack returns the top item, here the next table; an empty stack
            // throws.
            var nextTableInfo = _tableStack.ElementAt(0);
            // Every COM object wrapped with Infuse is registered in the pool, which releases them
            // when the using block ends.
            using (var pool = _factory.Create<IComReleasePool>())
            {
                var db = SessionProvider.BackgroundSession;
                var tables = pool.Infuse<Tables>(db.Tables);
                var table = pool.Infuse<Interop.DbServer.Table>(tables[nextTableInfo.Name]);
                nextTableInfo.SetProperties(table);
                // After filing with more than one table left, an archiving processor is built only
                // when the next table has a tree structure.
                if (afterFilling && _tableStack.Count > 1)
                    if (!nextTableInfo.HasTreeStructure)
                        return;
                // ElementAt(Count - 1) is the bottom of the stack, the table pushed first.
                var currentTableInfo = _tableStack.ElementAt(_tableStack.Count - 1);
                var masterRecord = SelectedRecord.RecordInfo;

                var step = this.ContextFactory.CreateArchivingProcessor(this, masterRecord, currentTableInfo);
                // Removes trailing steps until the last one is a filing finalizer for the selected
                // record's OID, so the new processor replaces any later steps.
                if (afterFilling && _tableStack.Count > 1)
                    while (true)
                    {
                        if (ClassicView.Steps[ClassicView.Steps.Count - 1] is IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>)
                        {
                            if (((IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>)ClassicView.Steps[ClassicView.Steps.Count - 1]).MasterRecord.RecordOid == RecordOid)
                                break;
                            ClassicView.Steps.RemoveAt(ClassicView.Steps.Count - 1);
                        }
                        else
                            ClassicView.Steps.RemoveAt(ClassicView.Steps.Count - 1);
                    }
                ClassicView.Steps.Add(step);
            }
        }

        /// <inheritdoc />
        public async Task SyncAsync()
        {
            // SyncAsync adds to the existing records without clearing them, which is why
            // RefreshAsync clears first.
            var results = await LoadResultsAsync();
            if (_masterSelectedRecord != null)
            {
                // If the remembered master record is among the results, only that one record is
                // shown, and it is selected. For example, with results A, B and C and the master
                // B, the list contains just B.
                var masterSelectedFound = results.FirstOrDefault(x => x.RecordOid == _masterSelectedRecord.RecordOid);
                // Cleared here so that later syncs list every result.
                _masterSelectedRecord = null;
                if (masterSelectedFound != null)
                {
                    _records.Add(masterSelectedFound);
                    masterSelectedFound.IsSelected = true;
                }
                else
                    _records.AddRange(results);
            }
            else
                _records.AddRange(results);
            if (Records.Count == 1 && _childRecords == null)
                Records.First().IsSelected = true;
        }

        /// <inheritdoc />
        public void OnCanCreateRecordChanged()
        {
            CanCreateRecordChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <inheritdoc />
        public async void OnRecordCreated(string recordOid)
        {
            // Reloads the full list so the new record appears, then selects it by OID. As an async
            // void method, it gives the caller nothing to await.
            _records.Clear();
            var results = await LoadResultsAsync();
            _records.AddRange(results);
            var createdRecord = _records.FirstOrDefault(y => y.RecordInfo.RecordOid == recordOid);
            if (createdRecord != null)
                createdRecord.IsSelected = true;
        }

        // Private Methods (6) 

        private void OnCanFocusChanged()
        {
            CanFocusChanged?.Invoke(this, EventArgs.Empty);
        }

        private async void OnSelectionChanged()
        {
            // Subscribers are told first; the next step is then built, and CanFocusChanged is
            // raised only after that step has been added.
            SelectionChanged?.Invoke(this, EventArgs.Empty);
            await SynthesizeNextStepAsync();
            OnCanFocusChanged();
        }

        private void OnRecordsCollectionChanged(object sender, EventArgs e)
        {
            HasRecords = _records.Count > 0;
        }

        private async Task SynthesizeNextStepAsync()
        {
            // Later steps are removed first, so a cleared selection leaves no stale successors.
            ClassicView.RemoveStepsAfter(this);
            if (SelectedRecord == null)
                return;

            var masterRecord = SelectedRecord.RecordInfo;

            // If the cache holds children of the picked record, an archiving processor is added
            // for it. The current table is pushed back, so the next selector, after its own pop,
            // lists the same table again at the child level.
            if (_childRecords != null && _childRecords.Any(x => x.ParentRecordOid == masterRecord.RecordOid))
            {
                CanStartArchiving = true;
                SynthesizeArchivingProcessor();
                _tableStack.Push(_tableInfo);
            }
            else if (_tableInfo.Name == _tableStack.Peek().Name)
                while (_tableInfo.Name == _tableStack.Peek().Name)
                    _tableStack.Pop();

            // With only one table left, there is no deeper selector, so archiving is enabled and
            // the processor is added instead.
            if (_tableStack.Count == 1)
            {
                CanStartArchiving = true;
                SynthesizeArchivingProcessor();
                return;
            }

            // The next step's Init pops from whatever stack it receives, so it gets a clone rather
            // than this step's stack.
            var clonedTableStack = _tableStack.Clone();
            var step = this.ContextFactory.CreateRecordSelector(
                this,
                masterRecord,
                ClassicView,
                clonedTableStack,
                _childRecords
            );

            ClassicView.Steps.Add(step);
            // The new step is expanded and loads its own records at once.
            step.IsExpanded = true;
            await step.SyncAsync();
        }

        private async Task<List<IRecordSelection<GroupInfo>>> LoadResultsAsync()
        {
            try
            {
                // IsLoading disables RefreshCommand while loading, and the finally block resets it
                // even if the query throws.
                IsLoading = true;
                // The query, including its COM calls, runs on a thread-pool thread rather than the
                // calling thread.
                return await Task.Run(() =>
                {
                    var recordInfoQuery = CreateRecordQuery();
                    // CreateRecordQuery is a lazy iterator, so it is materialized once;
                    // enumerating it twice would query the database twice.
                    IList<IRecordInfo<GroupInfo>> recordInfos = recordInfoQuery as IList<IRecordInfo<GroupInfo>> ?? recordInfoQuery.ToList();
                    // With no parent set but a record to preselect, the list is limited to that
                    // record's parent, so its siblings are shown.
                    if (string.IsNullOrEmpty(_parentRecordOid) && _masterSelectedRecord != null)
                        _parentRecordOid = recordInfos.FirstOrDefault(x => x.RecordOid == _masterSelectedRecord.RecordOid)?.ParentRecordOid;
                    _childRecords = new List<IRecordInfo<GroupInfo>>(recordInfos.Where(x => !string.IsNullOrEmpty(x.ParentRecordOid)));
                    // For example, given X with no parent and Y with parent X and an empty parent
                    // OID, only X is listed and _childRecords becomes [Y].
                    return (string.IsNullOrEmpty(_parentRecordOid) ? new List<IRecordInfo<GroupInfo>>(recordInfos.Where(x => string.IsNullOrEmpty(x.ParentRecordOid))) : new List<IRecordInfo<GroupInfo>>(recordInfos.Where(x => x.ParentRecordOid == _parentRecordOid))).Select(x =>
                    {
                        var results = _factory.Create<IRecordSelection<GroupInfo>>();
                        results.Init(this, x, _childRecords);
                        return results;
                    }).ToList();
                });
            }
            finally
            {
                IsLoading = false;
            }
        }

        private IEnumerable<IRecordInfo<GroupInfo>> CreateRecordQuery()
        {
            // When the cache already holds children of the current parent, they are served from
            // memory and the database is not queried.
            if (_childRecords != null && _childRecords.Any(x => x.ParentRecordOid == _parentRecordOid))
                foreach (var r in _childRecords) yield return r;

            else
            {
                var db = SessionProvider.BackgroundSession;
                using (var pool = _factory.Create<IComReleasePool>())
                {
                    var tables = pool.Infuse<Tables>(db.Tables);

                    var recordTable = pool.Infuse<Interop.DbServer.Table>(tables[_tableInfo.Name]);
                    var masterRecordTable = pool.Infuse<Interop.DbServer.Table>(tables[_masterRecord.TableName]);
                    // If the master record cannot be found in its table, the query yields no
                    // records.
                    if (!masterRecordTable.FindOid(_masterRecord.RecordOid, OrgDbNavEnum.orgDbNavFrst))
                        yield break;

                    var parser = pool.Infuse<Parser>(db.Parser);

                    // Refreshes the table info, including its filter and tree settings, from the
                    // server table before those settings build the requests below.
                    _tableInfo.SetProperties(recordTable);

                    // 0 Name des Datensatzes
                    // 1 Bezeichnung des Datensatzes
                    // 2 Sichtbarkeit
                    // 3 Elternordner
                    var prqs = new List<object>
                    {
                        pool.Infuse<ParserRequest>(recordTable.GetRecordTypePrq("Datensatz")),
                        pool.Infuse<ParserRequest>(recordTable.GetRecordLabelPrq())
                    };

                    // 2
                    prqs.Add(_tableInfo.HasRecordFilter
                        ? pool.Infuse<ParserRequest>(parser.CreateRequest(_tableInfo.RecordFilterExpression, OrgDbCreateRequestEnum.orgDbCreateQryStd))
                        : pool.Infuse<ParserRequest>(parser.CreateRequest("true", OrgDbCreateRequestEnum.orgDbCreateQryStd)));

                    // 3
                    prqs.Add(_tableInfo.HasTreeStructure
                        ? pool.Infuse<ParserRequest>(parser.CreateRequest($"{_tableInfo.Name}->{_tableInfo.TreeStructureFieldName}", OrgDbCreateRequestEnum.orgDbCreateQryStd))
                        : pool.Infuse<ParserRequest>(parser.CreateRequest($"\"\"", OrgDbCreateRequestEnum.orgDbCreateQryStd)));

                    // The filter hides records on the server unless hidden records are to be shown
                    // or the table has no filter.
                    var expression = Settings.ShowHiddenRecords || !_tableInfo.HasRecordFilter ? string.Empty : $"{_tableInfo.RecordFilterExpression}";

                    Array resultSetValues;
                    Array prqSetValues = prqs.ToArray();
                    try
                    {
                        // The OID flag adds the rows at -2 and -1 described below; any exception
                        // ends the query with no records.
                        resultSetValues = recordTable.GetValues(ref prqSetValues, -1, OrgDbGetValuesEnum.orgDbGetValuesIntoVar + (int)OrgDbGetValuesEnum.orgDbGetValuesIncludeOID, expression);
                    }
                    catch (Exception)
                    {
                        yield break;
                    }

                    // results[-2, i] ist die Datensatz OID
                    // results[-1, i] ist die Tabellen OID
                    // results[0 , i] ist der Datensatztype

                    var resultSet = resultSetValues as object[,];

                    // kein Ergebnis der Abfrage
                    if (resultSet == null)
                        yield break;

                    // Dimension 1 counts records, while dimension 0 indexes the requested values,
                    // starting at -2.
                    var colcount = resultSet.GetLength(1);

                    for (var i = 0; i <= colcount - 1; i++)
                    {
                        var groupInfo = _factory.Create<IRecordInfo<GroupInfo>>();
                        groupInfo.RecordOid = resultSet[-2, i] as string;
                        groupInfo.ItemName = resultSet[0, i] as string;
                        groupInfo.ItemExpression = resultSet[1, i] as string;
                        // Row 2 holds visibility, so IsHidden is its inverse; the cast throws if
                        // the value is not a bool.
                        groupInfo.IsHidden = !((bool)resultSet[2, i]);
                        groupInfo.ParentRecordOid = resultSet[3, i] as string;
                        groupInfo.TableName = _tableInfo.Name;
                        yield return groupInfo;
                    }
                }
            }

        }

        // Protected Methods (2) 

        /// <inheritdoc />
        protected override void OnIsDisabledChanged()
        {
            // Exceptions thrown by CanCreateRecordChanged handlers are swallowed, so a change in
            // disabled state is not interrupted by them.
            try
            {
                OnCanCreateRecordChanged();
            }
            catch (Exception)
            {
                // ignored
            }
        }

        /// <inheritdoc />
        protected override void DisposeManaged()
        {
            // Detaching the records and commands drops their references back to this step after
            // the base disposal.
            base.DisposeManaged();
            Records.ForEach(x => x.Detach());
            CreateRecordCommand?.Detach();
            FocusRecordCommand?.Detach();
        }

        #endregion Methods
    }
}
