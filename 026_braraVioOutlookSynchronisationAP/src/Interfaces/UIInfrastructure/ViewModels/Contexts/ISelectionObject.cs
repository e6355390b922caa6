/*
 * Anything selectable: IsSelected holds the state and SelectionChanged signals changes to it.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface ISelectionObject : INotifierOld
    {
        event EventHandler SelectionChanged;

        bool IsSelected { get; set; }
    }
}
