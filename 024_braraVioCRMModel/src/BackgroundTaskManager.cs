namespace braraVio.CRM.Model
{
    using System;
    using System.Windows;
    using System.ComponentModel;

    public static class BackgroundTaskManager
    {
        public static EventHandler<EventArgs> BackgroundTaskStarted;
        public static EventHandler<EventArgs> BackgroundTaskCompleted;

        /// <summary>
        /// Runs taskFunc on a worker thread; the completion handler raises BackgroundTaskCompleted
        /// before calling completionAction with the result.
        /// </summary>
        public static void RunBackgroundTask<T>(Func<T> taskFunc, Action<T> completionAction)
        {
            var bw = new BackgroundWorker();
            bw.DoWork += (sender, e) => e.Result = taskFunc.Invoke();
            bw.RunWorkerCompleted += (sender, e) =>
            {
                BackgroundTaskCompleted?.Invoke(null, EventArgs.Empty);
                // If taskFunc threw, reading e.Result rethrows here, so completionAction is
                // skipped while BackgroundTaskCompleted has already fired.
                completionAction.Invoke((T)e.Result);
            };
            BackgroundTaskStarted?.Invoke(null, EventArgs.Empty);
            bw.RunWorkerAsync();
        }
    }
}
