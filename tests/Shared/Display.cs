using System;
using System.Diagnostics;

namespace braraVio.Tests.Shared
{
    /// <summary>
    /// The X display that Mono's Windows Forms draws on: the one in DISPLAY (xvfb-run), else an
    /// Xvfb that this fixture starts on a free display number (which Xvfb reports once it is ready)
    /// and stops afterwards; -noreset, because the Xvfb that start beside it probe its socket, and a
    /// reset would drop the first connection. Linked into the test projects that draw WinForms controls.
    /// </summary>
    public sealed class Display : IDisposable
    {
        private readonly Process _xvfb;

        public Display()
        {
            if (!string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
                return;

            _xvfb = Process.Start(new ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1280x1024x24 -nolisten tcp -noreset") { UseShellExecute = false, RedirectStandardOutput = true });
            Environment.SetEnvironmentVariable("DISPLAY", ":" + _xvfb.StandardOutput.ReadLine());
        }

        public void Dispose()
        {
            if (_xvfb == null)
                return;
            // SIGTERM, so that Xvfb removes its lock file.
            Process.Start("kill", _xvfb.Id.ToString()).WaitForExit();
            _xvfb.WaitForExit();
        }
    }
}
