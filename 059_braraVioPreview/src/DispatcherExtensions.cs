/*
 * Runs an action synchronously on the dispatcher's thread, and does nothing when the action is
 * null.
 */
using System.Windows.Threading;
using System;

namespace braraVio.Preview
{
    static class DispatcherExtensions
    {
        public static void Invoke(this Dispatcher dispatcher, Action action)
        {
            if (action == null)
                return;

            dispatcher.Invoke(action);
        }
    }
}
