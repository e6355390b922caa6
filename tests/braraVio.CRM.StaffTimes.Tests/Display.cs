using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace braraVio.CRM.StaffTimes.Tests
{
    /// <summary>
    /// The X display that Mono's Windows Forms draws on: the one in DISPLAY (xvfb-run), else an
    /// Xvfb that this fixture starts on a free display number and stops afterwards.
    /// </summary>
    public sealed class Display : IDisposable
    {
        private readonly Process _xvfb;

        public Display()
        {
            if (!string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")))
                return;
            var number = 140;
            while (File.Exists("/tmp/.X" + number + "-lock"))
                number++;
            _xvfb = Process.Start(new ProcessStartInfo("Xvfb", ":" + number + " -screen 0 1280x1024x24 -nolisten tcp") { UseShellExecute = false });
            for (var i = 0; i < 100 && !File.Exists("/tmp/.X11-unix/X" + number); i++)
                Thread.Sleep(100);
            Environment.SetEnvironmentVariable("DISPLAY", ":" + number);
        }

        public void Dispose()
        {
            if (_xvfb == null)
                return;
            Process.Start("kill", _xvfb.Id.ToString()).WaitForExit();
            _xvfb.WaitForExit();
        }
    }
}
