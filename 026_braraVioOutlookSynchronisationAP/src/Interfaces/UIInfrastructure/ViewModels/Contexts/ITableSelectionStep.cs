/*
 * Contract for the step that picks a location table. Init takes the root step, Locations lists
 * ITableSelection entries, and SelectedLocation with SelectedLocationChanged tracks the choice.
 * TableStack is a get-only Stack of the same type that IRecordSelectionStep.Init and
 * CreateRecordSelector take.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ITableSelectionStep<Tgi, Tsc, Tic> : ISelectionStep, INotifierOld
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // Events:------------

        event EventHandler SelectedLocationChanged;

        // Fields:------------
        Stack<ITableInfo<Tsc, Tic>> TableStack { get; }
        IStepComposer StepComposer { get; set; }

        IContextFactory<Tgi, Tsc, Tic> ContextFactory { get; set; }
        IStructuredTableProvider<Tsc, Tic> StructuredTableProvider { get; set; }

        ObservableCollection<ITableSelection<Tsc, Tic>> Locations { get; }
        string SelectedLocationTable { get; }
        string SelectedLocationPrefix { get; }
        string SelectedLocationText { get; }
        ITableSelection<Tsc, Tic> SelectedLocation { get; set; }

        // Methods:-----------

        void Init(IRootSelectionStep<Tgi, Tsc, Tic> rootSelectionStep);
        
        void FinalizeSelection();

        /// <summary>
        /// Declares Initialize directly instead of deriving from IInitializable, next to the Init
        /// that takes the root step.
        /// </summary>
        void Initialize();
    }
}
