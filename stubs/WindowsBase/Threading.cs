// Stand-in for WPF's dispatcher (System.Windows.Threading in WindowsBase): a host without a screen
// has no UI thread with a message loop, so the dispatcher runs the work it is handed at once, on
// the calling thread, and its operations are complete when they are returned. A timer ticks on a
// pool thread.
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

namespace System.Windows.Threading
{
    public enum DispatcherPriority
    {
        Invalid = -1, Inactive = 0, SystemIdle = 1, ApplicationIdle = 2, ContextIdle = 3, Background = 4,
        Input = 5, Loaded = 6, Render = 7, DataBind = 8, Normal = 9, Send = 10
    }

    public sealed class Dispatcher
    {
        /// <summary>
        /// WPF gives each thread a dispatcher of its own. This stub hands every thread the same
        /// instance.
        /// </summary>
        private static readonly Dispatcher Current = new Dispatcher();

        public static Dispatcher CurrentDispatcher => Current;

        /// <summary>
        /// In WPF, CheckAccess is false and VerifyAccess throws on any thread but the dispatcher's
        /// own. Here access is always granted.
        /// </summary>
        public bool CheckAccess() => true;

        public void VerifyAccess()
        {
        }

        public void Invoke(Action callback) => callback();

        public TResult Invoke<TResult>(Func<TResult> callback, DispatcherPriority priority) => callback();

        public TResult Invoke<TResult>(Func<TResult> callback) => callback();

        public object Invoke(Delegate method, params object[] args) => method.DynamicInvoke(args);

        public DispatcherOperation InvokeAsync(Action callback) => DispatcherOperation.Run(() => { callback(); return null; });

        public DispatcherOperation InvokeAsync(Action callback, DispatcherPriority priority) => InvokeAsync(callback);

        public DispatcherOperation<TResult> InvokeAsync<TResult>(Func<TResult> callback) => new DispatcherOperation<TResult>(callback);

        public DispatcherOperation BeginInvoke(Delegate method, params object[] args) => DispatcherOperation.Run(() => method.DynamicInvoke(args));

        public DispatcherOperation BeginInvoke(Delegate method, DispatcherPriority priority, params object[] args) => BeginInvoke(method, args);
    }

    public class DispatcherOperation
    {
        protected DispatcherOperation(Task task)
        {
            Task = task;
        }

        public Task Task { get; }

        public TaskAwaiter GetAwaiter() => Task.GetAwaiter();

        internal static DispatcherOperation Run(Func<object> work)
        {
            var done = new TaskCompletionSource<object>();
            try { done.SetResult(work()); }
            catch (Exception e) { done.SetException(e); }
            return new DispatcherOperation(done.Task);
        }
    }

    public sealed class DispatcherOperation<TResult> : DispatcherOperation
    {
        internal DispatcherOperation(Func<TResult> work) : base(Complete(work))
        {
        }

        public new Task<TResult> Task => (Task<TResult>)base.Task;

        public TResult Result => Task.Result;

        public new TaskAwaiter<TResult> GetAwaiter() => Task.GetAwaiter();

        private static Task<TResult> Complete(Func<TResult> work)
        {
            var done = new TaskCompletionSource<TResult>();
            try { done.SetResult(work()); }
            catch (Exception e) { done.SetException(e); }
            return done.Task;
        }
    }

    public class DispatcherObject
    {
        public Dispatcher Dispatcher => Dispatcher.CurrentDispatcher;

        public bool CheckAccess() => true;

        public void VerifyAccess()
        {
        }
    }

    public class DispatcherTimer
    {
        private System.Threading.Timer _timer;

        public DispatcherTimer()
        {
        }

        public DispatcherTimer(DispatcherPriority priority)
        {
        }

        public TimeSpan Interval { get; set; }

        public bool IsEnabled => _timer != null;

        public event EventHandler Tick;

        public void Start()
        {
            Stop();
            _timer = new System.Threading.Timer(_ => Tick?.Invoke(this, EventArgs.Empty), null, Interval, Interval);
        }

        public void Stop()
        {
            _timer?.Dispose();
            _timer = null;
        }
    }
}
