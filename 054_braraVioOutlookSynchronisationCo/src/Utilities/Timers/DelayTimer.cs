/*
 * Debounces activity. The timer starts idle and only runs after Touch is called. Each Touch
 * restarts a one-shot System.Threading.Timer, so Elapsed fires once, on a thread-pool thread,
 * after Interval passes with no further Touch.
 */
using System;
using System.Threading;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Timers
{
    public sealed class DelayTimer
    {
        private readonly Timer _timer;

        public event EventHandler Elapsed;

        public DelayTimer(TimeSpan interval)
        {
            Interval = interval;
            _timer = new Timer(OnTimerElapsed);
        }

        public TimeSpan Interval { get; set; }

        public void Touch()
        {
            // Milliseconds above int.MaxValue (about 24.8 days) are clamped, and fractions are
            // truncated (1.9 ms becomes 1). A negative value other than -1 makes Change throw
            // ArgumentOutOfRangeException.
            int value = Interval.TotalMilliseconds > int.MaxValue ? int.MaxValue : (int)Interval.TotalMilliseconds;
            _timer.Change(value, Timeout.Infinite);
        }

        private void NotifyElapsed()
        {
            Elapsed?.Invoke(this, EventArgs.Empty);
        }

        private void OnTimerElapsed(object param)
        {
            NotifyElapsed();
        }
    }
}
