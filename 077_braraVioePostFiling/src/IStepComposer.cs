/*
 * Exposes mutable lists of errors and selection steps, plus a method that removes the steps after
 * a given one.
 */
using System.Collections.Generic;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing
{
    public interface IStepComposer
    {
        IList<ErrorContext> Errors { get; }
        IList<SelectionStep> Steps { get; }

        void RemoveStepsAfter(SelectionStep item);
    }
}
