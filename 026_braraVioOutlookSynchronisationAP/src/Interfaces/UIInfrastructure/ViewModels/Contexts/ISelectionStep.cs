/*
 * Shared contract of the step types here. The settable Next and Previous let steps be chained in
 * both directions, and each step carries IsDisabled and IsExpanded flags and an ActivateCommand.
 * Steps are IDisposable.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ISelectionStep : INotifierOld, IDisposable
    {
        // Fields:-------
        ISelectionStep Next { get; set; }
        ISelectionStep Previous { get; set; }

        bool IsDisabled { get; set; }
        bool IsExpanded { get; set; }

        IRelayCommand ActivateCommand { get; }
    }
}
