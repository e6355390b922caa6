/*
 * Builds each step of a selection-and-filing wizard: it asks the instance factory for an instance
 * of the requested interface, initializes it with the caller's data, and wires in the shared
 * services. The tracker, match selector, location selector and record selector also receive this
 * factory as their ContextFactory, so a step can create the steps that follow it, ending in a
 * filing finalizer. The session provider, selection sources and structured table provider are
 * settable properties read at creation time, so replacing one affects only products created
 * afterwards. A product obtained from the instance factory directly would lack the Init call and
 * the property wiring done here.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    /// <summary>
    /// Implements the context factory for GroupInfo records with SearchConfiguration and
    /// ImportConfiguration tables; every method returns a fresh instance from the instance factory.
    /// </summary>
    internal sealed class ContextFactory : IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration>
    {
        private readonly IAddInSettings _settingsProvider;
        private readonly IInstanceFactory _factory;
        private readonly IStepComposer _classicView;
        private readonly IDispatcherService _dispatcherService;
        /// <summary>
        /// Holds the filing service passed in as filingService; both finalizer-creating methods
        /// hand this same instance to their products.
        /// </summary>
        private readonly IFilingService<SearchConfiguration, ImportConfiguration> _archivingService;

        public ContextFactory(
            IAddInSettings settingsProvider,
            ISessionProvider sessionProvider,
            IDispatcherService dispatcherService,
            IEnumerable<IElementSelectionSource> elementSelectionSources,
            IStructuredTableProvider<SearchConfiguration, ImportConfiguration> structuredTableProvider,
            IFilingService<SearchConfiguration, ImportConfiguration> filingService,
            IInstanceFactory factory)
        {
            _settingsProvider = settingsProvider;
            SessionProvider = sessionProvider;
            _dispatcherService = dispatcherService;
            SelectionSources = elementSelectionSources;
            StructuredTableProvider = structuredTableProvider;
            _archivingService = filingService;
            _factory = factory;
        }

        /// <summary>
        /// Settable so callers can swap the session provider; products created earlier keep the
        /// value they were given.
        /// </summary>
        public ISessionProvider SessionProvider { get; set; }

        public IEnumerable<IElementSelectionSource> SelectionSources { get; set; }

        public IStructuredTableProvider<SearchConfiguration, ImportConfiguration> StructuredTableProvider { get; set; }

        public ISelectionTracker<GroupInfo, SearchConfiguration, ImportConfiguration> CreateSelectionTracker(
            IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> tables,
            IStepComposer classicView)
        {
            // Init and property assignments come before OnCreated, so any logic in OnCreated
            // already sees the tables, the view and this factory.
            var tracker = _factory.Create<ISelectionTracker<GroupInfo, SearchConfiguration, ImportConfiguration>>();

            tracker.Init(tables);
            tracker.ClassicView = classicView;
            tracker.ContextFactory = this;
            tracker.OnCreated();

            return tracker;

        }

        public IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> CreateMatchSelector(
            IEnumerable<IRecordInfo<GroupInfo>> matches,
            IStepComposer classicView)
        {
            // Same sequence as the tracker: Init with the candidate matches, set the view and this
            // factory, then call OnCreated last.
            var selectionStep = _factory.Create<IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>();

            selectionStep.Init(matches);
            selectionStep.ClassicView = classicView;
            selectionStep.ContextFactory = this;
            selectionStep.OnCreated();

            return selectionStep;
        }

        public ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> CreateLocationSelector(
            IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> selector,
            IStepComposer classicView)
        {
            // Unlike the other selectors, this step gets the view through StepComposer rather than
            // ClassicView, also receives the structured table provider, and has no OnCreated call
            // here.
            var tableSelectionStep = _factory.Create<ITableSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>();

            tableSelectionStep.Init(selector);
            tableSelectionStep.ContextFactory = this;
            tableSelectionStep.StepComposer = classicView;
            tableSelectionStep.StructuredTableProvider = StructuredTableProvider;

            return tableSelectionStep;
        }

        public IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> CreateArchivingProcessor(
            ISelectionStep predecessor, 
            IRecordInfo<GroupInfo> masterRecord, 
            ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            // Init receives the step that leads here, the chosen master record and the target
            // table; the services are assigned afterwards and OnCreated runs last.
            var nextStep = _factory.Create<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>();

            nextStep.Init(predecessor, masterRecord, table);
            nextStep.ArchivingService = _archivingService;
            nextStep.DispatcherService = _dispatcherService;
            nextStep.SelectionSources = SelectionSources;
            nextStep.StructuredTableProvider = StructuredTableProvider;
            nextStep.SessionProvider = SessionProvider;
            nextStep.OnCreated();

            return nextStep;
        }

        /// <summary>
        /// Unlike CreateArchivingProcessor, this calls neither Init nor OnCreated and sets no
        /// selection sources, so the returned finalizer carries only the filing, dispatcher, table
        /// and session services.
        /// </summary>
        public IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration> CreateOlSynchronizationProcessor()
        {
            var onlineSynchProcessor = _factory.Create<IFilingFinalizer<GroupInfo, SearchConfiguration, ImportConfiguration>>();
            onlineSynchProcessor.ArchivingService = _archivingService;
            onlineSynchProcessor.DispatcherService = _dispatcherService;
            onlineSynchProcessor.StructuredTableProvider = StructuredTableProvider;
            onlineSynchProcessor.SessionProvider = SessionProvider;

            return onlineSynchProcessor;
        }

        public IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> CreateRecordSelector(
            ISelectionStep predecessor, 
            IRecordInfo<GroupInfo> masterRecord,
            IStepComposer classicView, 
            Stack<ITableInfo<SearchConfiguration, ImportConfiguration>> tableStack, 
            IList<IRecordInfo<GroupInfo>> childRecords = null)
        {
            // childRecords defaults to null and goes to Init as given, together with the
            // predecessor, master record and table stack; this is the only product that receives
            // the add-in settings.
            var selectStep = _factory.Create<IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>>();

            selectStep.Init(predecessor, masterRecord, tableStack, childRecords);
            selectStep.Settings = _settingsProvider;
            selectStep.ClassicView = classicView;
            selectStep.ContextFactory = this;
            selectStep.SessionProvider = SessionProvider;
            selectStep.DispatcherService = _dispatcherService;

            return selectStep;
        }
    }
}
