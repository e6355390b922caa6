/*
 * Thin wrappers over a WPF Dispatcher: InvokeAsync queues the action at a priority and returns
 * without waiting, while Invoke blocks until the action has run.
 */
using System;
using System.Windows.Threading;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysDispatcher
    {
        #region Methods

        public static void InvokeAsync(this Dispatcher dispatcher,Action action, DispatcherPriority priority = DispatcherPriority.Normal)
        {
            dispatcher.BeginInvoke(action, priority);
        }

        public static void Invoke(this Dispatcher dispatcher, Action action)
        {
            dispatcher.Invoke(action);
        }

        #endregion
    }
}
