using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;

using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models;
using braraVio.Outlook.Synchronisation.Contracts.Factories;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Mit diesem Objekt werden die <see cref="SelectionStep"/> Objekte für den Arbeitsablauf der
    /// Ablage erzeugt.
    /// </summary>
    [Export]
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Archiving", Justification = "Archiving is a term used in the COM infrastructure of OLE DB")]
    [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
    [SuppressMessage("Microsoft.Usage", "CA2245:DoNotAssignPropertyToItself", Justification = "The property SelectionSources does not assign itself")]
    public sealed class ContextFactory
    {
        /// <summary>
        /// Der Logger für diese Klasse
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod()?.DeclaringType);

        #region Properties

        /// <summary>
        /// Holt oder setzt den Arbeitsablauf der Ablage.
        /// </summary>
        [Import]
        public IStepComposer ClassicView { get; set; }

        /// <summary>
        /// Holt oder setzt die Einstellungen der Ablage.
        /// </summary>
        [Import]
        public ISettingsProvider SettingsProvider { get; set; }

        /// <summary>
        /// Holt oder setzt den Provider für die Datenbanksitzung.
        /// </summary>
        [Import]
        public ISessionProvider SessionProvider { get; set; }

        /// <summary>
        /// Holt den Dispatcher-Service.
        /// </summary>
        [Import]
        public IDispatcherService DispatcherService { get; set; }

        /// <summary>
        /// Holt eine Sammlung der verfügbaren Auswahlquellen.
        /// </summary>
        [ImportMany]
        public IEnumerable<IElementSelectionSource> SelectionSources { get; set; }

        /// <summary>
        /// Holt den provider for the structure table model.
        /// </summary>
        [Import]
        public StructuredTableProvider StructuredTableProvider { get; set; }

        /// <summary>
        /// Holt den Ablageservice.
        /// </summary>
        [Import]
        public FilingService ArchivingService { get; set; }

        /// <summary>
        /// Holt einen Provider für die Ansichtsauswahl.
        /// </summary>
        [Import]
        public ActiveLayoutSelectionProvider ActiveLayoutSelectionProvider { get; set; }

        /// <summary>
        /// Holt oder setzt die Fabrik für die Synchronisation
        /// </summary>
        public ISyncingFactory SyncingFactory { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Erzeugt einen Schritt zum beobachten relevanter Tabellen.
        /// </summary>
        /// <param name="tables">Die zu beobachtenden Tabelleninformationen.</param>
        /// <returns>Das erzeugte Objekt.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "The object is returned by the factory")]
        public SelectionTracker CreateSelectionTracker(IEnumerable<TableInfo> tables)
        {
            // The properties are set in the initializer before OnCreated runs, because the tracker
            // opens tables through SessionProvider there.
            var tracker = new SelectionTracker(tables)
            {
                ClassicView = ClassicView,
                ContextFactory = this,
                SessionProvider = SessionProvider,
                DispatcherService = DispatcherService,
                ActiveLayoutSelectionProvider = this.ActiveLayoutSelectionProvider
            };
            // The caller owns the returned tracker and must dispose it to release its COM pool.
            tracker.OnCreated();
            return tracker;
        }

        /// <summary>
        /// Erzeugt einen Schritt zur Auswahl des Ausgangspunkts der Ablage.
        /// </summary>
        /// <param name="matches">Die einzufügenden Treffer.</param>
        /// <returns>Das erzeugte Objekt.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "The object is returned by the factory")]
        public RootSelectionStep CreateMatchSelector(IEnumerable<RecordInfo> matches)
        {
            // Only ClassicView and ContextFactory are set; the base step needs nothing more to
            // build its matches.
            var selector = new RootSelectionStep(matches)
            {
                ClassicView = ClassicView,
                ContextFactory = this
            };
            selector.OnCreated();
            return selector;
        }

        /// <summary>
        /// Erzeugt einen Schritt, mit dem ein Ablageort ausgewählt werden kann.
        /// </summary>
        /// <param name="selector">Der einfügende Auswahlschritt.</param>
        /// <returns>Das erzeugte Objekt.</returns>
        public TableSelectionStep CreateLocationSelector(RootSelectionStep selector)
        {
            // The step is returned uninitialized; the caller adds it to the composer and then
            // calls Initialize.
            var locationController = new TableSelectionStep(selector)
            {
                ContextFactory = this,
                StepComposer = ClassicView,
                SessionProvider = SessionProvider,
                StructuredTableProvider = StructuredTableProvider,
                DispatcherService = DispatcherService
            };
            return locationController;
        }

        /// <summary>
        /// Erzeugt einen Schritt zur Finalisierung der Ablage.
        /// </summary>
        /// <param name="predecessor">Der einfügende Auswahlschritt.</param>
        /// <param name="masterRecord">Der als Treffer gefundene Ablagehauptdatensatz.</param>
        /// <param name="table">Die Zieltabelle.</param>
        /// <returns>Das erzeugte Objekt.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "The object is returned by the factory")]
        public FilingFinalizer CreateArchivingProcessor(SelectionStep predecessor, RecordInfo masterRecord, TableInfo table)
        {
            var finalize = new FilingFinalizer(predecessor, masterRecord, table)
            {
                ArchivingService = ArchivingService,
                DispatcherService = DispatcherService,
                SelectionSources = SelectionSources,
                StructuredTableProvider = StructuredTableProvider,
                SessionProvider = SessionProvider
            };

            // SyncingFactory is set only when present, so the finalizer keeps its own default when
            // none is configured.
            if (SyncingFactory != null)
            {
                finalize.SyncingFactory = SyncingFactory;
            }

            // OnCreated runs after all services are assigned so that it can use them.
            finalize.OnCreated();
            return finalize;
        }

        /// <summary>
        /// Erzeugt einen Schritt zur Finalisierung eines OL-Syncing-Prozesses
        /// </summary>
        /// <returns>Das erzeugte Objekt</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "The object is returned by the factory")]
        public FilingFinalizer CreateOlSynchronizationProcessor(ISyncingFactory syncingFactory)
        {
            // Created without a predecessor, record or table and without OnCreated, so the caller
            // finishes setting it up.
            var finalize = new FilingFinalizer
            {
                ArchivingService = ArchivingService,
                DispatcherService = DispatcherService,
                StructuredTableProvider = StructuredTableProvider,
                SessionProvider = SessionProvider,
                SyncingFactory = syncingFactory
            };

            return finalize;
        }

        /// <summary>
        /// Erstellt einen Datensatzselektor.
        /// </summary>
        /// <param name="predecessor">Der einfügende Auswahlschritt.</param>
        /// <param name="masterRecord">Der vorhergehende Schritt.</param>
        /// <param name="tableStack">Der Stack der nächsten Schritte.</param>
        /// <param name="childRecords">Ggf. gefundene Kindrecords.</param>
        /// <returns>
        /// The <see cref="RecordSelectionStep"/>.
        /// </returns>
        public RecordSelectionStep CreateRecordSelector(
            SelectionStep predecessor,
            RecordInfo masterRecord,
            Stack<TableInfo> tableStack,
            IList<RecordInfo> childRecords = null)
        {
            // Unlike the finalizer, the selector is returned without any creation step being
            // called.
            var selector = new RecordSelectionStep(predecessor, masterRecord, tableStack, childRecords)
            {
                Settings = SettingsProvider,
                ClassicView = ClassicView,
                ContextFactory = this,
                SessionProvider = SessionProvider,
                DispatcherService = DispatcherService
            };

            return selector;
        }

        #endregion Methods
    }
}
