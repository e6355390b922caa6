/*
 * Holds lists of errors and steps; RemoveStepsAfter takes the step after which the following steps
 * are to be removed.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    public interface IStepComposer
    {
        IList<IErrorContext> Errors { get; }
        IList<ISelectionStep> Steps { get; }

        void RemoveStepsAfter(ISelectionStep item);
    }
}
