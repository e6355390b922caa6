/*
 * Wraps Dispatcher calls as extension methods so callers can invoke delegates with or without
 * waiting.
 */
using System;
using System.Windows.Threading;

namespace braraVio.ePost.Contracts
{
    public static class DispatcherExtensions
    {
        public static void InvokeAsync(this Dispatcher dispatcher, Action action, DispatcherPriority priority = DispatcherPriority.Normal)
        {
            // Queues the action and returns at once; the DispatcherOperation is discarded.
            dispatcher.BeginInvoke(action, priority);
        }
        public static void Invoke(this Dispatcher dispatcher, Action action)
        {
            // This binds to Dispatcher's own Invoke, since instance methods take precedence over
            // extension methods, so it does not recurse.
            dispatcher.Invoke(action);
        }
    }
}
