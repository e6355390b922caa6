/*
 * Offers the writable message-import tables reachable from the root step's matched table as target
 * locations, and builds the next step once one is picked. Initialize fills Locations. Setting
 * SelectedLocation raises change notifications and then, for a non-null value, rebuilds TableStack
 * by walking from the chosen table up through its parents. A single table on the stack leads
 * straight to a filing finalizer step; more tables add a record selection step that works through
 * the stack. Both kinds of step come from ContextFactory and are appended to StepComposer.Steps
 * after any later steps are removed.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models;
using braraVio.Interop.DbServer;
using Database = braraVio.Interop.DbServer.Database;

namespace braraVio.ePost.Filing.Contexts
{
    public sealed class TableSelectionStep : SelectionStep
    {
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Deduplicates candidate tables by name, so a table reached through different branches is
        /// listed once.
        /// </summary>
        private static readonly TableInfoEqualityComparer Comparer = new TableInfoEqualityComparer();
        private readonly RootSelectionStep _rootSelectionStep;
        private TableSelection? _selectedLocation;


        public TableSelectionStep(RootSelectionStep step)
        {
            // Links this step after the root step in both directions, so the chain can be walked
            // either way.
            _rootSelectionStep = step;
            Locations = new ObservableCollection<TableSelection>();
            TableStack = new Stack<TableInfo>();
            //previous
            Previous = step;
            Previous.Next = this;
        }
        /// <summary>
        /// The selected table is pushed first and its ancestors after it, so Peek yields the
        /// outermost table kept.
        /// </summary>
        public Stack<TableInfo> TableStack { get; private set; }
        public IDispatcherService DispatcherService { get; set; }
        public ISessionProvider SessionProvider { get; set; }
        public StructuredTableProvider StructuredTableProvider { get; set; }

        public IStepComposer? StepComposer { get; set; }
        public ContextFactory? ContextFactory { get; set; }

        private async Task SynthesizeNextStepAsync()
        {
            try
            {
                // Steps built for an earlier selection are dropped first, so a new location
                // replaces them instead of stacking more.
                StepComposer.RemoveStepsAfter(this);
                TableStack.Clear();


                // The using declaration keeps the pool alive until the method returns, which
                // includes the awaited record selector setup.
                Database session = SessionProvider.BackgroundSession;
                using ComReleasePool pool = new();

                Interop.DbServer.Tables tables = pool.Infuse(session.Tables);
                string rootName = _rootSelectionStep.SelectedMatchTable;
                Interop.DbServer.Table root = pool.Infuse(tables[rootName]);

                TableInfo? current = StructuredTableProvider.GetTable(SelectedLocation.TableName);
                // Example: for a selected table C whose parent B has the same name as the root
                // table's intersection, C is pushed and B ends the walk unpushed, leaving [C]. A
                // parentless import table ends the walk after being pushed itself.
                while (current != null)
                {

                    if (current.IsMessageImportTable && current.Parent is null)
                    {
                        TableStack.Push(current);
                        break;
                    }

                    if (StructuredTableProvider.TryFindIntersection(root.Name, out TableInfo? surrogate) && current.Name == surrogate.Name)
                    {
                        break;
                    }

                    TableStack.Push(current);

                    current = current.Parent;
                }

                // current is non-null here only when a break ended the walk. With one table on the
                // stack and a tree-structured current, current is pushed too; in the example
                // above, a tree-structured B gives [C, B], so the record selector runs.
                if (current != null && TableStack.Count == 1 && current.HasTreeStructure) TableStack.Push(current);

                // A single table needs no record choice and goes straight to the finalizer.
                if (TableStack.Count == 1)
                {
                    FinalizeSelection();
                }
                else
                {
                    await SynthesizeRecordSelectorAsync();
                }
            }
            finally
            {
            }
        }
        private async Task SynthesizeRecordSelectorAsync()
        {
            try
            {
                // The record selector starts from the root step's matched record and the collected
                // table path.
                RecordInfo masterRecord = _rootSelectionStep.SelectedMatch.RecordInfo;
                RecordSelectionStep selector = ContextFactory.CreateRecordSelector(this, masterRecord, TableStack, null);
                StepComposer.Steps.Add(selector);
                selector.IsExpanded = true;
                await selector.SyncAsync();


            }
            finally
            {
            }
        }

        public void FinalizeSelection()
        {
            try
            {
                // Peek takes the last pushed, outermost table; on an empty stack it throws, and
                // the catch logs it.
                TableInfo activeTable = TableStack.Peek();
                RecordInfo master = _rootSelectionStep.SelectedMatch.RecordInfo;
                 FilingFinalizer finalizer = ContextFactory.CreateArchivingProcessor(this, master, activeTable);
                StepComposer.Steps.Add(finalizer);
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        public void Initialize()
        {
            try
            {
                List<TableInfo> intersections = [];
                string tableName = _rootSelectionStep.SelectedMatchTable;
                // Only the one intersection of the matched table is used; if none exists,
                // Locations keeps its previous contents.
                bool hasIntersections = StructuredTableProvider.TryFindIntersection(tableName, out TableInfo tableInfo);
                if (!hasIntersections)
                {
                    Log.Debug("No Intersections found.");
                    return;
                }

                intersections.Add(tableInfo);

                // Gathers import tables from the intersection's subtree in pre-order, keeps the
                // first table of each name and drops any that cannot be written.
                IEnumerable<TableInfo> importTables =
                    intersections.SelectMany(SelectImportTables).Distinct(Comparer).Where(x => x.CanWrite);

                Locations.Clear();
                Locations.AddRange(importTables.Select(x => new TableSelection(this, x)).OrderBy(x => x.TableDisplayName));

                IsExpanded = true;
                // If a location was selected, clearing it raises the notifications and event but
                // builds no next step because the value is null.
                SelectedLocation = null;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
            finally
            {

            }
        }
        /// <summary>
        /// Yields the table itself when it is an import table, then recurses into its children,
        /// producing a depth-first pre-order listing.
        /// </summary>
        private static IEnumerable<TableInfo> SelectImportTables(TableInfo table)
        {

            try
            {
                if (table.IsMessageImportTable)
                {
                    yield return table;
                }

                foreach (TableInfo child in table.Children.SelectMany(SelectImportTables))
                {
                    yield return child;
                }
            }
            finally
            {
            }
        }

        public event EventHandler? SelectedLocationChanged;
        /// <summary>
        /// Subscribers are notified first, then next-step building runs; since this async void
        /// method cannot be awaited, its exceptions are caught and logged here.
        /// </summary>
        private async void OnSelectedLocationChanged()
        {
            EventHandler? handler = SelectedLocationChanged;
            handler?.Invoke(this, EventArgs.Empty);

            try
            {
                if (SelectedLocation is not null) await SynthesizeNextStepAsync();
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }

        }

        public ObservableCollection<TableSelection> Locations { get; private set; }

        public string SelectedLocationTable => SelectedLocation == null ? string.Empty : SelectedLocation.TableName;
        public string SelectedLocationPrefix => SelectedLocation == null ? string.Empty : "Zieltabelle: ";
        public string SelectedLocationText => SelectedLocation == null ? "Zieltabelle auswählen ..." : SelectedLocation.TableDisplayName;


        public TableSelection? SelectedLocation
        {
            get { return _selectedLocation; }
            set
            {
                // Assigning the same instance again is ignored, so the next step is not rebuilt.
                if (_selectedLocation == value) return;
                _selectedLocation = value;
                OnPropertyChanged(() => SelectedLocation);
                OnPropertyChanged(() => SelectedLocationText);
                OnPropertyChanged(() => SelectedLocationTable);
                OnPropertyChanged(() => SelectedLocationPrefix);
                // Runs last so listeners already see the updated display properties.
                OnSelectedLocationChanged();
            }
        }

        private sealed class TableInfoEqualityComparer : IEqualityComparer<TableInfo>
        {
            /// <summary>
            /// Equality and hash code both depend only on Name, which keeps them consistent for
            /// Distinct.
            /// </summary>
            public bool Equals(TableInfo x, TableInfo y)
            {
                return (x.Name == y.Name);
            }

            public int GetHashCode(TableInfo obj)
            {
                return obj.Name.GetHashCode() ^ 0x0c;
            }
        }

    }
}
