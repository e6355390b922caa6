/*
 * Lets the user pick a target table for a match chosen in a preceding root step, then builds the
 * steps that follow. Initialize finds the provider's table for the root step's match table and
 * fills Locations with that table and its descendants that are writable message or appointment
 * import tables, one per name, sorted by display name. Setting SelectedLocation raises change
 * notifications and SelectedLocationChanged, then rebuilds later steps. It walks from the chosen
 * table up through its parents onto TableStack and adds either an archiving processor or a record
 * selector. Init must run before Initialize or any selection, since both read the root step, and
 * StepComposer, ContextFactory and StructuredTableProvider are assigned from outside.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    internal sealed class TableSelectionStep : SelectionStep, ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>
    {
        /// <summary>
        /// Tables with equal Name count as the same, so Distinct in Initialize keeps only the first
        /// table seen for each name.
        /// </summary>
        private static readonly TableInfoEqualityComparer Comparer = new TableInfoEqualityComparer();
        private IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> _rootSelectionStep;
        private ITableSelection<SearchConfiguration, ImportConfiguration> _selectedLocation;

        private readonly IInstanceFactory _factory;
        private readonly ISessionProvider _sessionProvider;

        public event EventHandler SelectedLocationChanged;

        /// <summary>
        /// Filled by SynthesizeNextStepAsync with the chosen table at the bottom and its ancestors
        /// above it, so Peek returns the last table pushed.
        /// </summary>
        public Stack<ITableInfo<SearchConfiguration, ImportConfiguration>> TableStack { get; } = new Stack<ITableInfo<SearchConfiguration, ImportConfiguration>>();
        public ObservableCollection<ITableSelection<SearchConfiguration, ImportConfiguration>> Locations { get; } = new ObservableCollection<ITableSelection<SearchConfiguration, ImportConfiguration>>();

        public TableSelectionStep(IInstanceFactory factory, ISessionProvider sessionProvider)
        {
            _factory = factory;
            _sessionProvider = sessionProvider;
        }

        public IStepComposer StepComposer { get; set; }

        public IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration> ContextFactory { get; set; }

        public IStructuredTableProvider<SearchConfiguration, ImportConfiguration> StructuredTableProvider { get; set; }

        public string SelectedLocationTable => SelectedLocation?.TableName ?? string.Empty;

        public string SelectedLocationPrefix => SelectedLocation != null ? "Zieltabelle: " : string.Empty;

        /// <summary>
        /// With no selection the prefix and table name are empty and the text shows a prompt
        /// instead of a display name.
        /// </summary>
        public string SelectedLocationText => SelectedLocation != null ? SelectedLocation.TableDisplayName : "Zieltabelle auswählen ...";

        public ITableSelection<SearchConfiguration, ImportConfiguration> SelectedLocation
        {
            get => _selectedLocation;
            set
            {
                // Reference comparison: assigning the current selection again raises no
                // notifications and does not rebuild the later steps.
                if (_selectedLocation == value) return;
                _selectedLocation = value;
                OnPropertyChanged(() => SelectedLocation);
                OnPropertyChanged(() => SelectedLocationText);
                OnPropertyChanged(() => SelectedLocationTable);
                OnPropertyChanged(() => SelectedLocationPrefix);
                OnSelectedLocationChanged();
            }
        }

        /// <summary>
        /// Links this step after the root step in both directions and keeps the root step for
        /// reading its selected match later.
        /// </summary>
        public void Init(IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> step)
        {
            _rootSelectionStep = step;
            Previous = step;
            Previous.Next = this;
        }

        public void FinalizeSelection()
        {
            try
            {
                // Peek throws on an empty stack, and the catch then leaves StepComposer unchanged.
                var ancestorTable = TableStack.Peek();
                var recordInfo = _rootSelectionStep.SelectedMatch.RecordInfo;
                var finalizer = ContextFactory.CreateArchivingProcessor(this, recordInfo, ancestorTable);
                StepComposer.Steps.Add(finalizer);
            }
            catch (Exception)
            {
            }
        }

        public void Initialize()
        {
            try
            {
                var tables = new List<ITableInfo<SearchConfiguration, ImportConfiguration>>();

                // Add search table
                var selectedMatchTable = _rootSelectionStep.SelectedMatchTable;
                ITableInfo<SearchConfiguration, ImportConfiguration> searchTable;
                // With no matching table the method returns early, leaving Locations and the
                // selection as they were.
                if (!StructuredTableProvider.TryFindIntersection(selectedMatchTable, out searchTable))
                {
                    return;
                }
                tables.Add(searchTable);

                // Add supported descendants
                var descendants = tables.SelectMany(SelectImportTables).Distinct(Comparer).Where(x => x.CanWrite);

                // The search table itself is included only if it is an import table. Example:
                // table A (not import) with child B (writable message import) and child C
                // (read-only appointment import) yields just B.
                Locations.Clear();
                Locations.AddRange(descendants.Select(x =>
                {
                    var tableSelection = _factory.Create<ITableSelection<SearchConfiguration, ImportConfiguration>>();
                    tableSelection.Init(this, x);
                    return tableSelection;
                }).OrderBy(x => x.TableDisplayName));

                // Clearing the selection raises notifications only if one existed, and since it
                // becomes null no next step is built.
                IsExpanded = true;
                SelectedLocation = null;
            }
            catch (Exception)
            {
            }
        }

        private async Task SynthesizeNextStepAsync()
        {
            // Steps built for an earlier selection are removed and the stack reset, so each
            // selection starts from scratch.
            StepComposer.RemoveStepsAfter(this);
            TableStack.Clear();

            var db = _sessionProvider.BackgroundSession;
            // Objects passed through Infuse go to the pool, which is disposed when the using block
            // ends, including on the early return after FinalizeSelection.
            using (var pool = _factory.Create<IComReleasePool>())
            {
                var tables = pool.Infuse(db.Tables);
                var selectedMatchTable = _rootSelectionStep.SelectedMatchTable; // Get the selected match table name from the root selection step
                var matchTable = pool.Infuse(tables[selectedMatchTable]); // Get the matching table from the database based on the selected match table name

                var table = StructuredTableProvider.GetTable(SelectedLocation.TableName);
                var targetTable = pool.Infuse(tables[table.Name]);

                // Fills the provider's table description from the live database table before the
                // walk reads it.
                table.SetProperties(targetTable);

                // A parentless import table is pushed and ends the walk, while reaching the root
                // step's match table ends it without a push. Any other table is pushed and the
                // walk moves to its parent. Example: chosen C, parent B, B's parent A the match
                // table, pushes C and B, stops at A, and the count of 2 leads to a record
                // selector.
                while (table != null)
                {
                    if (IsSupportedImportTable(table) && table.Parent == null)
                    {
                        TableStack.Push(table);
                        break;
                    }

                    ITableInfo<SearchConfiguration, ImportConfiguration> buffered;
                    if (StructuredTableProvider.TryFindIntersection(matchTable.Name, out buffered) && table.Name == buffered.Name)
                        break;

                    TableStack.Push(table);
                    table = table.Parent;
                }

                // When only the chosen table was pushed and the walk stopped on a tree-structured
                // table, that table is pushed too, so a record selector is built instead of
                // finalizing.
                if (table != null && TableStack.Count == 1 && table.HasTreeStructure)
                {
                    TableStack.Push(table);
                }

                // A single table means no ancestor record has to be picked, so the archiving
                // processor is added directly.
                if (TableStack.Count == 1)
                {
                    FinalizeSelection();
                    return;
                }
                await SynthesizeRecordSelectorAsync();

                return;
            }
        }
        /// <summary>
        /// The record selector receives the whole table stack and is expanded before its sync is
        /// awaited.
        /// </summary>
        private async Task SynthesizeRecordSelectorAsync()
        {
            var recordInfo = _rootSelectionStep.SelectedMatch.RecordInfo;
            var context = ContextFactory.CreateRecordSelector(this, recordInfo, StepComposer, TableStack);
            StepComposer.Steps.Add(context);
            context.IsExpanded = true;
            await context.SyncAsync();
        }

        private static bool IsSupportedImportTable(ITableInfo<SearchConfiguration, ImportConfiguration> table) => table.IsMessageImportTable || table.IsAppointmentImportTable;

        /// <summary>
        /// Depth first: yields the table if it is an import table, then recurses into its children,
        /// so import tables below non-import tables still appear.
        /// </summary>
        private static IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> SelectImportTables(ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            if (IsSupportedImportTable(table)) yield return table;

            foreach (var child in table.Children.SelectMany(SelectImportTables))
            {
                yield return child;
            }
        }

        private sealed class TableInfoEqualityComparer : IEqualityComparer<ITableInfo<SearchConfiguration, ImportConfiguration>>
        {
            public bool Equals(ITableInfo<SearchConfiguration, ImportConfiguration> x, ITableInfo<SearchConfiguration, ImportConfiguration> y) => x.Name == y.Name;
            /// <summary>
            /// The hash uses only Name, matching Equals, so equal tables land in the same bucket.
            /// </summary>
            public int GetHashCode(ITableInfo<SearchConfiguration, ImportConfiguration> obj) => obj.Name.GetHashCode() ^ 12;
        }

        /// <summary>
        /// Handlers of SelectedLocationChanged run before the later steps are rebuilt, and the
        /// catch keeps exceptions from leaving this method.
        /// </summary>
        private async void OnSelectedLocationChanged()
        {
            try
            {
                SelectedLocationChanged?.Invoke(this, EventArgs.Empty);

                if (SelectedLocation != null)
                {
                    await SynthesizeNextStepAsync();
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
