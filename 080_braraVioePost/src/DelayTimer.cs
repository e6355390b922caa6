/*
 * Works as a debounce timer: each Touch restarts a one-shot System.Threading.Timer, so Elapsed
 * fires once, on a thread-pool thread, only after Interval passes with no further Touch.
 */
using System;
using System.Threading;

namespace braraVio.ePost;

public sealed class DelayTimer
{
    private readonly Timer _timer;

    public DelayTimer(TimeSpan interval)
    {
        Interval = interval;
        _timer = new Timer(OnTimerElapsed);
    }

    public event EventHandler Elapsed;

    private void NotifyElapsed()
    {
        var elapsed = Elapsed;
        elapsed?.Invoke(this, EventArgs.Empty);
    }

    public TimeSpan Interval { get; set; }

    private void OnTimerElapsed(object param)
    {
        NotifyElapsed();
    }

    public void Touch()
    {
        // Intervals longer than int.MaxValue milliseconds (about 24.8 days) are clamped to that
        // value. A period of -1 disables repeating.
        var ms = Interval.TotalMilliseconds > int.MaxValue ? int.MaxValue : (int)Interval.TotalMilliseconds;
        _timer.Change(ms, -1);
    }
}
