using System;
using System.Runtime.ExceptionServices;
using System.Threading;

namespace braraVio.Tests.Shared
{
    /// <summary>
    /// Runs a test on a thread of its own in a single-threaded apartment, as a host's UI thread is,
    /// waits for it at most the given time and passes on what it threw. Linked into the test projects
    /// that drive WinForms controls.
    /// </summary>
    public static class UiThread
    {
        public static T Run<T>(Func<T> test, TimeSpan timeout, string timeoutMessage)
        {
            T result = default(T);
            Exception error = null;
            var thread = new Thread(() => { try { result = test(); } catch (Exception e) { error = e; } });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            if (!thread.Join(timeout)) throw new TimeoutException(timeoutMessage);
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
            return result;
        }

        public static void Run(Action test, TimeSpan timeout, string timeoutMessage)
            => Run<object>(() => { test(); return null; }, timeout, timeoutMessage);
    }
}
