using System;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// Runs work on the thread of the user interface.
    /// </summary>
    public interface IDispatcherService
    {
        bool IsInvokeRequired { get; }

        /// <summary>Queues the action on the UI thread and returns at once.</summary>
        void InvokeAsync(Action action);

        /// <summary>Throws unless called on the UI thread.</summary>
        void AssertDispatcherThread();
    }
}
