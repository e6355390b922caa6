using System;
using System.Diagnostics;

// Mono's WinForms keeps one balloon window for all tray icons, and its controls are not meant for
// several threads: the tests' engines, each with its own tray icon, take turns as one add-in would.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    /// <summary>
    /// The tray icon is a WinForms NotifyIcon, which needs an X display: without one (as in CI) the
    /// tests start their own Xvfb, as xvfb-run would.
    /// </summary>
    internal static class Display
    {
        private static readonly object Lock = new object();
        private static Process _xvfb;

        public static void Ensure()
        {
            lock (Lock)
            {
                if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"))) Start();
            }

            // No message loop runs in a test: continuations must not be posted to a WinForms
            // context that the tray icon's controls would install on the test's thread.
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = false;
        }

        private static void Start()
        {
            // A small shell watches this process and ends the Xvfb when it is gone, also after a
            // crash of the test host (a ProcessExit handler would not run then).
            var self = Process.GetCurrentProcess().Id;
            _xvfb = Process.Start(new ProcessStartInfo("sh",
                $"-c \"Xvfb -displayfd 1 -nolisten tcp -screen 0 1024x768x24 2>/dev/null & x=$!; while kill -0 {self} 2>/dev/null; do sleep 1; done; kill $x\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            var display = _xvfb.StandardOutput.ReadLine();
            Environment.SetEnvironmentVariable("DISPLAY", ":" + display.Trim());
        }
    }
}
