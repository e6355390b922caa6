/*
 * Contract for the root selection step that offers matching records. Matches lists them as
 * IRootSeletion entries, and SelectedMatch together with SelectedMatchChanged tracks the choice.
 * The table, prefix and text strings describe the selected match for display.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IRootSelectionStep<Tgi, Tsc, Tic> : ISelectionStep, INotifierOld, IFocusable
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // Events:-----------
        event System.EventHandler SelectedMatchChanged;

        // Fields:-----------

        IContextFactory<Tgi, Tsc, Tic> ContextFactory { get; set; }
        IRootSeletion<Tgi> SelectedMatch { get; set; }
        IStepComposer ClassicView { get; set; }

        IFocusRecordCommand FocusRecordCommand { get; }

        bool HasMatches { get; }

        string SelectedMatchTable { get; }
        string SelectedMatchPrefix { get; }
        string SelectedMatchText { get; }

        IList<IRootSeletion<Tgi>> Matches { get; }

        // Method:------------
        void OnCreated();
        void Reset();
        /// <summary>
        /// matches defaults to null, so Init() with no argument is a valid call.
        /// </summary>
        void Init(IEnumerable<IRecordInfo<Tgi>> matches = null);
    }
}
