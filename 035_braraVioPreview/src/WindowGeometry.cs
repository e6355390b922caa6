/*
 * Saves and restores a window's placement as one pipe-separated string of left, top, width,
 * height, window state and topmost flag. ConvertGeometryToString writes the fields in that order
 * and RestoreGeometryFromString reads them back by position, so the two must change together. A
 * normal-state geometry is applied only if its rectangle touches some screen's working area;
 * otherwise the window keeps its current placement.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Reflection;
using System.Windows;
using System.Windows.Forms;
using log4net;

namespace braraVio.Preview
{
    static class WindowGeometry
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        [SuppressMessage("Microsoft.Performance", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Int32.TryParse(System.String,System.Int32@)", Justification = "Default values are taken.")]
        [SuppressMessage("Microsoft.Performance", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Boolean.TryParse(System.String,System.Boolean@)", Justification = "Default values are taken.")]
        [SuppressMessage("Microsoft.Design", "CA2200:RethrowToPreserveStackDetails", Justification = "Legacy code. No reasonable alternative implementation available because of the special exception handling.")]
        internal static void RestoreGeometryFromString(string thisWindowGeometry, ref Window windowIn)
        {
            // Null or empty input centres the window in normal state.
            if (string.IsNullOrEmpty(thisWindowGeometry))
            {
                windowIn.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                windowIn.WindowState = WindowState.Normal;
                if (_log.IsInfoEnabled)
                    _log.Info("No window geomertry settings found, using default values");
                return;
            }
            // split the string into its parts
            var winPos = thisWindowGeometry.Split('|');

            // position the window
            var state = winPos[4];

            // The topmost field is optional: a five-field string leaves Topmost unchanged, and an
            // unparsable value sets it to false.
            if (winPos.Length > 5)
            {
                bool topMost;
                if (!bool.TryParse(winPos[5], out topMost))
                    windowIn.Topmost = false;
                else
                    windowIn.Topmost = topMost;
            }

            // Compared against the enum names written by ConvertGeometryToString; Minimized or any
            // other value applies no position or size.
            if (state == "Normal")
            {
                double left;
                if (!double.TryParse(winPos[0], out left))
                    left = 193;
                double top;
                if (!double.TryParse(winPos[1], out top))
                    top = 125;
                double width;
                // An unset WPF size is NaN, which is written as text and parses back as NaN, so it
                // falls back to the default just like a parse failure.
                if (!double.TryParse(winPos[2], out width) || double.IsNaN(width))
                    width = 342;
                double height;
                if (!double.TryParse(winPos[3], out height) || double.IsNaN(height))
                    height = 600;

                // The check truncates to int, so 193.7 is tested as 193, but the original doubles
                // are what get applied.
                if (IsVisibleOnAnyScreen((int)left, (int)top, (int)width, (int)height))
                {
                    windowIn.Left = left;
                    windowIn.Top = top;
                    windowIn.Width = width;
                    windowIn.Height = height;
                    windowIn.WindowStartupLocation = WindowStartupLocation.Manual;
                    windowIn.WindowState = WindowState.Normal;
                }
            }
            else if (state == "Maximized")
            {
                // Stored position and size are ignored; a fixed restore point of 100, 100 is set
                // before maximizing.
                windowIn.Left = 100;
                windowIn.Top = 100;
                windowIn.WindowStartupLocation = WindowStartupLocation.Manual;
                windowIn.WindowState = WindowState.Maximized;
            }

            if (_log.IsInfoEnabled)
                _log.Info("Window geometry restored");
        }

        public static string ConvertGeometryToString(Window window)
        {
            // Numbers are written in the current culture, which TryParse also reads with; for
            // example "193|125|342|600|Normal|False".
            return window.Left + "|" + window.Top + "|" + window.Width + "|" + window.Height + "|" + window.WindowState + "|" + window.Topmost;
        }

        private static bool IsVisibleOnAnyScreen(int left, int top, int width, int height)
        {
            // Any overlap with a working area counts as visible, even a single pixel.
            var windowRect = new Rectangle(left, top, width, height);
            foreach (var screen in Screen.AllScreens)
                if (screen.WorkingArea.IntersectsWith(windowRect))
                {
                    if (_log.IsInfoEnabled)
                        _log.Info("Window is visible");
                    return true;
                }
            if (_log.IsInfoEnabled)
                _log.Info("Window is not visible");
            return false;
        }
    }
}
