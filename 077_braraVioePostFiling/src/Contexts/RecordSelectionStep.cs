/*
 * Lists the records of one table for the master record and, on selection, appends the next step to
 * ClassicView. The step pops its table from the stack it is given. A selected record with children
 * pushes that table back. When one table is left, an archiving processor from ContextFactory ends
 * the chain. Records are read on a worker thread from the background session. Records with a
 * parent are cached in _childRecords and passed on to the next step. SessionProvider, Settings,
 * ClassicView and ContextFactory must be set before SyncAsync or a selection runs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Filing.Models;
using braraVio.ePost.Filing.Models.Serialization;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Der Schritt zur Auswahl eines Datensatzes: er listet die Datensätze der obersten Tabelle des
    /// Tabellenstapels unter dem Hauptdatensatz und baut nach der Auswahl den nächsten Schritt, bis
    /// nur noch die Zieltabelle bleibt, für die der Abschluss der Ablage folgt.
    /// </summary>
    public sealed class RecordSelectionStep : SelectionStep, IRecordCreator, IFocusable
    {
        private readonly RecordInfo _masterRecord;
        /// <summary>
        /// Top-to-bottom order: the next table to pick first, the target table last.
        /// </summary>
        private readonly Stack<TableInfo> _tableStack;
        private readonly TableInfo _tableInfo;
        /// <summary>
        /// The records with a non-empty parent from the last load; lower levels of a tree table are
        /// served from this cache.
        /// </summary>
        private IList<RecordInfo> _childRecords;
        /// <summary>
        /// Empty means list the top-level records; otherwise list only the children of this OID.
        /// </summary>
        private string _parentRecordOid;
        /// <summary>
        /// A one-shot preselection, cleared by the first SyncAsync.
        /// </summary>
        private RecordInfo _masterSelectedRecord;
        private RecordInfo _selectedRecord;

        /// <summary>
        /// Liefert einen Schritt für die oberste Tabelle des Stapels; ist der Hauptdatensatz einer
        /// dieser Tabelle, wird er vorausgewählt.
        /// </summary>
        public RecordSelectionStep(SelectionStep predecessor, RecordInfo masterRecord, Stack<TableInfo> tableStack, IList<RecordInfo> childRecords = null)
        {
            _masterRecord = masterRecord;
            _tableStack = tableStack;
            // The table shown by this step leaves the stack; what remains describes the steps
            // after it.
            _tableInfo = tableStack.Pop();
            if (childRecords != null && childRecords.Count > 0)
            {
                _childRecords = childRecords;
                // In child mode the step lists the children of the record selected in the previous
                // step.
                _parentRecordOid = _masterRecord.RecordOid;
            }
            else
            {
                if (_tableInfo.Name == _masterRecord.TableName)
                    _masterSelectedRecord = _masterRecord;
                _parentRecordOid = string.Empty;
            }

            Records = new ObservableCollection<RecordInfo>();
            CreateRecordCommand = new CreateRecordCommand(this);
            FocusRecordCommand = new FocusRecordCommand(this);
            Previous = predecessor;
            // Links the steps both ways, so each step can find its predecessor and its successor.
            Previous.Next = this;
        }

        public event EventHandler CanCreateRecordChanged;

        public event EventHandler CanFocusChanged;

        public ISettingsProvider Settings { get; set; }

        public IStepComposer ClassicView { get; set; }

        public ContextFactory ContextFactory { get; set; }

        public ISessionProvider SessionProvider { get; set; }

        public IDispatcherService DispatcherService { get; set; }

        public CreateRecordCommand CreateRecordCommand { get; private set; }

        public FocusRecordCommand FocusRecordCommand { get; private set; }

        public ObservableCollection<RecordInfo> Records { get; private set; }

        public RecordInfo MasterRecord => _masterRecord;

        public TableInfo Table => _tableInfo;

        public string SelectedRecordText => _selectedRecord != null ? _selectedRecord.ItemExpression : $"{_tableInfo.ItemName} auswählen ...";

        public RecordInfo SelectedRecord
        {
            get { return _selectedRecord; }
            set
            {
                // Setting the same record again does nothing. It does not rebuild the following
                // steps.
                if (_selectedRecord == value) return;
                _selectedRecord = value;
                OnPropertyChanged(() => SelectedRecord);
                OnPropertyChanged(() => SelectedRecordText);
                OnSelectedRecordChanged();
            }
        }

        /// <summary>
        /// The callback reads IsDisabled, so OnIsDisabledChanged raises CanCreateRecordChanged.
        /// </summary>
        public Func<bool> CanCreateRecordCallback => () => !IsDisabled;

        public Func<bool> CanFocusCallback => () => SelectedRecord != null;

        /// <summary>
        /// These two properties read SelectedRecord without a null check.
        /// </summary>
        public string RecordOid => SelectedRecord.RecordOid;

        public string FocusTable => SelectedRecord.TableName;

        /// <summary>
        /// Lädt die Datensätze neu.
        /// </summary>
        public async Task RefreshAsync()
        {
            Records.Clear();
            await SyncAsync();
        }

        /// <summary>
        /// Lädt die Datensätze; ein vorausgewählter Hauptdatensatz wird allein gezeigt und gewählt,
        /// ebenso ein einzelner Datensatz ohne Unterordner.
        /// </summary>
        public async Task SyncAsync()
        {
            var results = await LoadResultsAsync();
            // The record is matched by OID, so a different RecordInfo instance with the same OID
            // is still found.
            var preselected = _masterSelectedRecord == null ? null : results.FirstOrDefault(x => x.RecordOid == _masterSelectedRecord.RecordOid);
            // Cleared before the list is filled, so a later refresh lists every record.
            _masterSelectedRecord = null;
            if (preselected != null) Records.Add(preselected);
            else results.ForEach(Records.Add);

            // A single record is selected automatically only when the table has no child records;
            // otherwise the user must choose. _childRecords is always set by LoadResultsAsync
            // before this test.
            if (preselected != null || (Records.Count == 1 && _childRecords.Count == 0))
                SelectedRecord = Records.First();
        }

        /// <summary>
        /// Erzeugt den Abschluss der Ablage in die äußerste Tabelle des Stapels unter dem gewählten
        /// Datensatz; nach einer Ablage nur, wenn die nächste Tabelle ein Baum ist.
        /// </summary>
        public void SynthesizeArchivingProcessor(bool afterFilling = false)
        {
            // Enumerating a Stack starts at the top, so ElementAt(0) is the next table, and
            // ElementAt(Count - 1) below is the bottom, the target. With [Folder, Target],
            // afterFilling and a Folder without a tree structure, nothing is built.
            var nextTableInfo = _tableStack.ElementAt(0);
            if (afterFilling && _tableStack.Count > 1 && !nextTableInfo.HasTreeStructure)
                return;

            var currentTableInfo = _tableStack.ElementAt(_tableStack.Count - 1);
            var step = ContextFactory.CreateArchivingProcessor(this, SelectedRecord, currentTableInfo);
            // Later steps are removed before the processor is added, so it always follows this
            // step directly.
            ClassicView.RemoveStepsAfter(this);
            ClassicView.Steps.Add(step);
        }

        public void OnRecordCreated(string recordOid)
        {
            // The task is not awaited; the reload runs after the caller returns.
            _ = ReloadAndSelectAsync(recordOid);
        }

        private async Task ReloadAndSelectAsync(string recordOid)
        {
            Records.Clear();
            (await LoadResultsAsync()).ForEach(Records.Add);
            var created = Records.FirstOrDefault(x => x.RecordOid == recordOid);
            // The new record is selected only if the reload finds its OID. Selecting it builds the
            // next steps as usual.
            if (created != null) SelectedRecord = created;
        }

        protected override void OnIsDisabledChanged()
        {
            CanCreateRecordChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void DisposeManaged()
        {
            base.DisposeManaged();
            CreateRecordCommand.Detach();
            FocusRecordCommand.Detach();
        }

        private async void OnSelectedRecordChanged()
        {
            // CanFocusChanged is raised only after the next step is built and loaded. When the
            // selection is cleared, it is raised with no step built.
            if (_selectedRecord != null) await SynthesizeNextStepAsync();
            CanFocusChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Der gewählte Datensatz hat Unterordner dieser Tabelle: die Ablage darunter wird
        /// angeboten und die Tabelle bleibt für eine tiefere Ebene auf dem Stapel. Bleibt nur eine
        /// Tabelle, folgt der Abschluss, sonst der Schritt für die nächste Tabelle.
        /// </summary>
        private async Task SynthesizeNextStepAsync()
        {
            // Any steps from an earlier selection are dropped before new ones are built.
            ClassicView.RemoveStepsAfter(this);
            var masterRecord = SelectedRecord;

            if (_childRecords.Any(x => x.ParentRecordOid == masterRecord.RecordOid))
            {
                // The processor is built before the push, while the stack still lacks this table.
                // The push lets the next step list this record's children from the same table.
                SynthesizeArchivingProcessor();
                _tableStack.Push(_tableInfo);
            }
            else
                while (_tableStack.Count > 1 && _tableInfo.Name == _tableStack.Peek().Name)
                    _tableStack.Pop();

            if (_tableStack.Count == 1)
            {
                SynthesizeArchivingProcessor();
                return;
            }

            // The next step pops from the stack it receives; the child cache is handed on with it.
            var step = ContextFactory.CreateRecordSelector(this, masterRecord, _tableStack.Clone(), _childRecords);
            ClassicView.Steps.Add(step);
            // The step is expanded before loading, so its list fills while it is already open.
            step.IsExpanded = true;
            await step.SyncAsync();
        }

        private async Task<List<RecordInfo>> LoadResultsAsync()
        {
            // The COM query runs on a pool thread. Records are changed only after the await.
            return await Task.Run(() =>
            {
                var recordInfos = CreateRecordQuery().ToList();
                // On the first load with a preselection, the master's parent is looked up. A
                // master in folder P then lists P's children, itself among them.
                if (string.IsNullOrEmpty(_parentRecordOid) && _masterSelectedRecord != null)
                    _parentRecordOid = recordInfos.FirstOrDefault(x => x.RecordOid == _masterSelectedRecord.RecordOid)?.ParentRecordOid;
                _childRecords = recordInfos.Where(x => !string.IsNullOrEmpty(x.ParentRecordOid)).ToList();
                // With no parent OID the top-level records are returned; otherwise only the
                // children of that parent.
                return string.IsNullOrEmpty(_parentRecordOid)
                    ? recordInfos.Where(x => string.IsNullOrEmpty(x.ParentRecordOid)).ToList()
                    : recordInfos.Where(x => x.ParentRecordOid == _parentRecordOid).ToList();
            });
        }

        /// <summary>
        /// Die Datensätze der Tabelle, die zum Hauptdatensatz gehören (Bezeichnung, Name,
        /// Sichtbarkeit, Elternordner), oder die schon gelesenen Unterordner.
        /// </summary>
        private IEnumerable<RecordInfo> CreateRecordQuery()
        {
            // Reuses the cache when it already holds children of the wanted parent, which avoids a
            // database query.
            if (_childRecords != null && _childRecords.Any(x => x.ParentRecordOid == _parentRecordOid))
                return _childRecords;

            var result = new List<RecordInfo>();
            var db = SessionProvider.BackgroundSession;
            using (var pool = new ComReleasePool())
            {
                var tables = pool.Infuse(db.Tables);
                var recordTable = pool.Infuse(tables[_tableInfo.Name]);
                var masterRecordTable = pool.Infuse(tables[_masterRecord.TableName]);
                // If the master record is not found in its own table, the list is empty.
                if (!masterRecordTable.FindOid(_masterRecord.RecordOid, OrgDbNavEnum.orgDbNavFrst))
                    return result;

                var parser = pool.Infuse(db.Parser);
                // Four requests: record type, label, the record filter as a visibility flag
                // ("true" without a filter), and the tree parent field (an empty string literal
                // without a tree).
                Array prqs = new object[]
                {
                    pool.Infuse(recordTable.GetRecordTypePrq("Datensatz")),
                    pool.Infuse(recordTable.GetRecordLabelPrq()),
                    pool.Infuse(parser.CreateRequest(_tableInfo.HasRecordFilter ? _tableInfo.RecordFilterExpression : "true", OrgDbCreateRequestEnum.orgDbCreateQryStd)),
                    pool.Infuse(parser.CreateRequest(_tableInfo.HasTreeStructure ? $"{_tableInfo.Name}->{_tableInfo.TreeStructureFieldName}" : "\"\"", OrgDbCreateRequestEnum.orgDbCreateQryStd))
                };
                // An empty expression reads all records. The filter applies unless hidden records
                // are shown.
                var expression = Settings.ShowHiddenRecords || !_tableInfo.HasRecordFilter ? string.Empty : _tableInfo.RecordFilterExpression;

                object[,] values;
                try
                {
                    values = recordTable.GetValues(ref prqs, -1, OrgDbGetValuesEnum.orgDbGetValuesIntoVar + (int)OrgDbGetValuesEnum.orgDbGetValuesIncludeOID, expression) as object[,];
                }
                catch (Exception)
                {
                    // Any failure of the query yields an empty list, and no error is reported.
                    return result;
                }

                if (values == null) return result;
                for (var i = 0; i < values.GetLength(1); i++)
                {
                    // Row -2 holds the OID, and rows 0 to 3 hold the answers to the four requests
                    // in order. A false filter value marks the record hidden.
                    result.Add(new RecordInfo
                    {
                        RecordOid = values[-2, i] as string,
                        ItemName = values[0, i] as string,
                        ItemExpression = values[1, i] as string,
                        IsHidden = !(bool)values[2, i],
                        ParentRecordOid = values[3, i] as string,
                        TableName = _tableInfo.Name,
                        Group = GroupInfo.Default
                    });
                }
            }

            return result;
        }
    }
}
