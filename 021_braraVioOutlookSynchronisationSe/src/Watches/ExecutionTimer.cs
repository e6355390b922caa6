/*
 * Wraps a stopwatch so Start and Stop can be called repeatedly without error; a later Start
 * resumes and adds to the elapsed time instead of resetting it.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using System;
using System.Diagnostics;

namespace braraVio.Outlook.Synchronisation.Services.Watches
{
    internal class ExecutionTimer : IExecutionTimer
    {
        private readonly Stopwatch _stopwatch = new Stopwatch();

        public TimeSpan Elapsed => _stopwatch.Elapsed;

        public void Start()
        {
            if (!_stopwatch.IsRunning)
            {
                _stopwatch.Start();
            }
        }

        public void Stop()
        {
            if (_stopwatch.IsRunning)
            {
                _stopwatch.Stop();
            }
        }
    }
}
