using System;
using System.Diagnostics;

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
                if (!string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"))) return;
                _xvfb = Process.Start(new ProcessStartInfo("Xvfb", "-displayfd 1 -nolisten tcp -screen 0 1024x768x24")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true,
                });
                var display = _xvfb.StandardOutput.ReadLine();
                Environment.SetEnvironmentVariable("DISPLAY", ":" + display.Trim());
                AppDomain.CurrentDomain.ProcessExit += (sender, e) => { try { _xvfb.Kill(); } catch (InvalidOperationException) { } };
            }
        }
    }
}
