using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;

using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Verfolgt offene Karteireiter auf Mehrfachvorkommen und passt GUI und Verarbeitung
    /// entsprechend an.
    /// </summary>
    public sealed class SelectionTracker : RootSelectionStep
    {
        #region Attributes

        /// <summary>
        /// Die interne Logging-Instanz
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Der Vergleicher für TableInfo Objekte
        /// </summary>
        private static readonly TableNameComparer Comparer = new TableNameComparer();

        /// <summary>
        /// Die Liste der zu trackenden Tabellen.
        /// </summary>
        private readonly IList<TableInfo> _tableInfos = new List<TableInfo>();

        /// <summary>
        /// Die Liste der geöffneten Datenbanktabellen.
        /// </summary>
        private readonly IList<Table> _tables = new List<Table>();

        /// <summary>
        /// Der Freigabepool für die Comobjekte.
        /// </summary>
        private readonly ComReleasePool _pool = new ComReleasePool();

        #endregion Attributes

        #region Constructors

        /// <summary>
        /// Liefert einen neue Instanz der <see cref="SelectionTracker"/> Klasse.
        /// </summary>
        public SelectionTracker(IEnumerable<TableInfo> tables)
            : base(new List<RecordInfo>())
        {
            // The tracked tables are captured once here; OnCreated opens them and GenerateMatches
            // walks them, so later changes to the passed sequence have no effect.
            _tableInfos.AddRange(tables);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Holt oder setzt den provider für die Datenbanksitzung.
        /// </summary>
        public ISessionProvider SessionProvider { get; internal set; }

        /// <summary>
        /// Holt oder setzt den Dispatcher-Service.
        /// </summary>
        public IDispatcherService DispatcherService { get; internal set; }

        /// <summary>
        /// Ein Provider für die Ansichtsauswahl.
        /// </summary>
        public ActiveLayoutSelectionProvider ActiveLayoutSelectionProvider { get; internal set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Führt einen Initialisierungschritt durch.
        /// </summary>
        public override void OnCreated()
        {
            // SessionProvider must be set before OnCreated runs, which CreateSelectionTracker does
            // through its object initializer; each opened table goes into _pool so DisposeManaged
            // releases its COM reference.
            _tables.AddRange(_tableInfos.Select(x => _pool.Infuse(SessionProvider.Session.Tables[x.Name])));
            _tables.ForEach(
                tbl =>
                {
                });

            // The handler is subscribed here and not removed in DisposeManaged, so the provider
            // keeps this tracker reachable for as long as the provider lives.
            this.ActiveLayoutSelectionProvider.SelectionChanged += this.OnActiveTableLayoutSelectionChanged;

            // The base call fills Matches through the overridden GenerateMatches, so the tables
            // above must already be open; any exception in it is logged and swallowed by the base.
            base.OnCreated();
        }

        /// <summary>
        /// Behandelt Änderungen der Ansichtsauswahl.
        /// </summary>
        private void OnActiveTableLayoutSelectionChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Generiert die Liste der Tabellen für das Auswahlverfahren.
        /// </summary>
        /// <returns></returns>
        protected override IList<RootSeletion> GenerateMatches()
        {
            // One entry per distinct table name that is an import branch; an empty branch table
            // yields an entry only when its TableInfo is flagged as an import table.
            var recordsController = new List<RecordInfo>();

            // Duplicates are removed by name only, so two TableInfo objects for the same table
            // with different IsImportTable flags collapse to whichever comes first.
            foreach (var table in _tableInfos.Distinct(Comparer))
            {
                var db = this.SessionProvider.Session;
                // The table is fetched afresh from the session on every refresh instead of reusing
                // _tables, because the same name can stand for a table in a different state.
                Table tbl = db.GetTableWithCleanUp(table.Name);

                //Prüfe das Vorhandensein des Ast-Ast-Feldes auf der Tabelle,
                //im Falle des Nichtvorhandenseins handelt es sich nicht um einen Importast.
                if (!tbl.IsImportBranchTable())
                {
                    // Tables without the branch field are skipped entirely and produce no match,
                    // not even the empty placeholder.
                    continue;
                }

                //die Tabelle enthält leider favorisierte Datensätze, daher
                //müssen gleiche Tabellen immer wieder neu geöffnet werden
                //eine Tabelle kann gleich lauten, sich aber im Zustand unterscheiden!

                // leere Tabelle
                if (tbl.Eof)
                {
                    // An empty table that is not flagged as an import table adds nothing, so the
                    // match list can end up empty.
                    if (table.IsImportTable)
                    {
                        var emptyRecord = GenerateEmptyRecordSurrogate(tbl);
                        recordsController.Add(emptyRecord);
                    }
                }
                // Tabelle mit Datensätzen
                else
                {
                    // The per-record COM objects live only inside this using block; the strings
                    // read from them are copied into RecordInfo before release.
                    using (var pool = new ComReleasePool())
                    {
                        var prqLabel = pool.Infuse(tbl.GetRecordLabelPrq());
                        var prqType = pool.Infuse(tbl.GetRecordTypePrq("Datensatz"));

                        //Liefert den Beschreibungstext (Name und Inhalt) des Datensatzes, genutzt wird der Selektor,
                        //welcher für die Anzeige in den Ansichten gesetzt ist. Sollte für den Datensatz kein Selektor
                        //gesetzt sein, wird sein OID geliefert.
                        var recordInfo = new RecordInfo
                        {
                            ItemName = prqType.Evaluate() as string,
                            ItemExpression = prqLabel.Evaluate() as string,
                            TableName = tbl.Name,
                            RecordOid = tbl.RecordOid
                        };

                        // Only the current record of the table is taken, so each table contributes
                        // at most one match.
                        recordsController.Add(recordInfo);
                    }
                }
            }

            // The array returned here replaces the base records list; the constructor's empty list
            // is never used by this subclass.
            return recordsController.Select(x => new RootSeletion(x, this)).ToArray();
        }

        /// <summary>
        /// Generiert einen Stellvertreter für eine leere Tabelle.
        /// </summary>
        /// <param name="table">Die Tabelle.</param>
        /// <returns></returns>
        private RecordInfo GenerateEmptyRecordSurrogate(Table table)
        {
            // Builds a placeholder match for an empty table so the user can still choose that
            // table as a filing root.
            using (var pool = new ComReleasePool())
            {
                var prqType = pool.Infuse(table.GetRecordTypePrq("Datensatz"));
                //Liefert den Beschreibungstext (Name und Inhalt) des Datensatzes, genutzt wird der Selektor,
                //welcher für die Anzeige in den Ansichten gesetzt ist. Sollte für den Datensatz kein Selektor
                //gesetzt sein, wird sein OID geliefert.
                var recordInfo = new RecordInfo
                {
                    ItemName = prqType.Evaluate() as string,
                    ItemExpression = Properties.Resources.NoRootRecord,
                    TableName = table.Name,
                    RecordOid = string.Empty
                };
                // RecordOid is empty, which RootSeletion treats as always matching the tenant and
                // as having no tooltip reason.
                return recordInfo;
            }
        }

        #region Event Handling

        /// <summary>
        /// Behandelt Änderungen in der Datenbanktabelle.
        /// </summary>
        /// <param name="e">Ein Enum, welcher anzeigt, welche Änderung geschehen ist.</param>
        private void OnTableChanged(OrgDbTableChangedEnum e)
        {
            // Only navigation and selection resets change which record is current; other table
            // changes leave the matches as they are.
            if (!e.HasFlag(OrgDbTableChangedEnum.orgDbRecordNavigated) &&
                !e.HasFlag(OrgDbTableChangedEnum.orgDbResetSelection))
            {
                return;
            }

            // Table events can arrive off the UI thread, so the refresh is queued on the WPF
            // dispatcher because it changes an ObservableCollection bound to the view.
            System.Windows.Application.Current.Dispatcher.InvokeAsync(RefreshMatches);
        }

        #endregion Event Handling

        #region IDisposable Support

        /// <summary>
        /// Führt anwendungsspezifische Aufgaben durch, die mit der Freigabe, der Zurückgabe
        /// oder dem Zurücksetzen von nicht verwalteten Ressourcen zusammenhängen.
        /// </summary>
        protected override void DisposeManaged()
        {
            // Base cleanup detaches the matches first; the pooled tables are released afterwards
            // by disposing _pool.
            base.DisposeManaged();

            if (_tables != null)
            {
                _tables.ForEach(tbl =>
                {
                });
            }

            if (_pool != null)
            {
                _pool.Dispose();
            }
        }

        #endregion IDisposable Support

        #endregion Methods

        /// <summary>
        /// Vergleicht Tabelleninformationen anhand des Tabellennamens.
        /// </summary>
        private sealed class TableNameComparer : IEqualityComparer<TableInfo>
        {
            /// <summary>
            /// Prüft, ob zwei Tabelleninformationen denselben Namen tragen.
            /// </summary>
            public bool Equals(TableInfo x, TableInfo y)
            {
                // Name comparison is ordinal and case-sensitive, so names differing only in case
                // count as different tables.
                return x.Name == y.Name;
            }

            /// <summary>
            /// Liefert den Hashcode des Tabellennamens.
            /// </summary>
            public int GetHashCode(TableInfo obj)
            {
                // A null Name throws here, so every tracked TableInfo must carry a name.
                return obj.Name.GetHashCode();
            }
        }
    }
}
