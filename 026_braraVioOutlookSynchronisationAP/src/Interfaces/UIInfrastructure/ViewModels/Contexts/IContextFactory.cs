using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    /* We reference the IoC container (which is basically a kind of factory therefore) 
     * and simply let it do the abstract factory job. If we need some arguments that we don't use 
     * to register instances within the container, we can't use the IoC factory for that and this 
     * or some other factory-class with special factory-methods has to be implemented anyway.*/
    public interface IContextFactory<Tgi, Tsc, Tic>
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // Fields:---------
        ISessionProvider SessionProvider { get; set; }
        /// <summary>
        /// Passed on to the steps and finalizers this factory creates.
        /// </summary>
        IEnumerable<IElementSelectionSource> SelectionSources { get; set; }
        /// <summary>
        /// Set through a property rather than the constructor, so it has to be assigned before the
        /// first Create call.
        /// </summary>
        IStructuredTableProvider<Tsc, Tic> StructuredTableProvider { get; set; }

        // Methods:--------------

        ISelectionTracker<Tgi, Tsc, Tic> CreateSelectionTracker(IEnumerable<ITableInfo<Tsc, Tic>> tables, IStepComposer classicView);

        /// <summary>
        /// Builds the root step in which the user picks one of the matching records; an empty list
        /// gives a step without matches.
        /// </summary>
        IRootSelectionStep<Tgi, Tsc, Tic> CreateMatchSelector(IEnumerable<IRecordInfo<Tgi>> matches, IStepComposer classicView);

        /// <summary>
        /// Builds the step that follows the root selector, in which the target table is chosen.
        /// </summary>
        ITableSelectionStep<Tgi, Tsc, Tic> CreateLocationSelector(IRootSelectionStep<Tgi, Tsc, Tic> selector, IStepComposer classicView);

        /// <summary>
        /// Builds the finalizer for the chosen master record and table, linked after the given
        /// predecessor step.
        /// </summary>
        IFilingFinalizer<Tgi, Tsc, Tic> CreateArchivingProcessor(ISelectionStep predecessor, IRecordInfo<Tgi> masterRecord, ITableInfo<Tsc, Tic> table);

        /// <summary>
        /// Synchronisation needs no selection chain, so this overload takes no predecessor, record
        /// or table.
        /// </summary>
        IFilingFinalizer<Tgi, Tsc, Tic> CreateOlSynchronizationProcessor();

        /// <summary>
        /// The table stack carries the tables nested under the master record; childRecords is
        /// optional and defaults to null when they must still be loaded.
        /// </summary>
        IRecordSelectionStep<Tgi, Tsc, Tic> CreateRecordSelector(ISelectionStep predecessor,
                                                                    IRecordInfo<Tgi> masterRecord,
                                                                    IStepComposer classicView,
                                                                    Stack<ITableInfo<Tsc, Tic>> tableStack, 
                                                                    IList<IRecordInfo<Tgi>> childRecords = null);
    }
}
