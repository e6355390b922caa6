/*
 * Runs a function on a BackgroundWorker thread and hands its result to a completion action. The
 * static BackgroundTaskStarted handler is raised before the work starts, and
 * BackgroundTaskCompleted is raised just before the completion action runs.
 */
namespace braraVio.CRM.Model
{
    using System;
    using System.Windows;
    using System.ComponentModel;

    public static class BackgroundTaskManager
    {
        public static EventHandler<EventArgs> BackgroundTaskStarted;
        public static EventHandler<EventArgs> BackgroundTaskCompleted;

        public static void RunBackgroundTask<T>(Func<T> taskFunc, Action<T> completionAction)
        {
            var bw = new BackgroundWorker();
            bw.DoWork += (sender, e) => e.Result = taskFunc.Invoke();
            bw.RunWorkerCompleted += (sender, e) =>
            {
                BackgroundTaskCompleted?.Invoke(null, EventArgs.Empty);
                // If taskFunc threw, e.Result is not read and completionAction receives
                // the default value of T.
                completionAction.Invoke(e.Error == null ? (T)e.Result : default(T));
            };
            // Raised on the caller's thread before RunWorkerAsync, so subscribers always see
            // Started before the matching Completed.
            BackgroundTaskStarted?.Invoke(null, EventArgs.Empty);
            bw.RunWorkerAsync();
        }
    }
}
