/*
 * Saves and restores a WPF window's bounds and state as the pipe-separated string
 * Left|Top|Width|Height|State. GeometryToString writes that string, and GeometryFromString reads
 * it back. An empty string centers the window; Normal restores the bounds only if they overlap a
 * screen's working area; Maximized maximizes the window. Any other state leaves the window
 * unchanged.
 */
namespace braraVio.CRM.Model
{
    using System.Windows;
    using System.Drawing;
    using System.Windows.Forms;

    public static class WindowGeometry
    {
        public static void GeometryFromString(string thisWindowGeometry, ref System.Windows.Window windowIn)
        {
            if (string.IsNullOrEmpty(thisWindowGeometry))
            {
                windowIn.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                windowIn.WindowState = WindowState.Normal;
                return;
            }
            // At least five fields are needed, or the index throws. float.Parse uses the current
            // culture, as double.ToString does in GeometryToString.
            var numArray = thisWindowGeometry.Split(new char[] {'|'});
            var str = numArray[4];
            if (str == "Normal")
            {
                var x = float.Parse(numArray[0]);
                var y = float.Parse(numArray[1]);
                var width = float.Parse(numArray[2]);
                var height = float.Parse(numArray[3]);
                // If the saved rectangle touches no screen, the window is left as it was.
                if (!IsVisibleOnAnyScreen(x, y, width, height)) return;
                windowIn.Left = x;
                windowIn.Top = y;
                windowIn.Width = width;
                windowIn.Height = height;
                windowIn.WindowStartupLocation = WindowStartupLocation.Manual;
                windowIn.WindowState = WindowState.Normal;
            }
            else
            {
                // Any state other than Normal or Maximized, such as Minimized, changes nothing.
                if (str != "Maximized") return;
                // A fixed manual position of 100,100 is set before the state becomes Maximized.
                windowIn.Left = 100.0;
                windowIn.Top = 100.0;
                windowIn.WindowStartupLocation = WindowStartupLocation.Manual;
                windowIn.WindowState = WindowState.Maximized;
            }
        }

        public static string GeometryToString(Window window)
        {
            // For example, "100|50|800|600|Normal".
            return window.Left.ToString() + "|" + window.Top.ToString() + "|" + window.Width.ToString() + "|" +
                   window.Height.ToString() + "|" + window.WindowState.ToString();
        }

        private static bool IsVisibleOnAnyScreen(float left, float top, float width, float height)
        {
            // Coordinates are truncated to int, and any overlap counts. A window at x -700 with
            // width 800 spans -700 to 100, so it still intersects a screen starting at 0.
            var rect = new Rectangle((int) left, (int) top, (int) width, (int) height);
            var allScreens = Screen.AllScreens;
            foreach (var screen in allScreens)
            {
                if (screen.WorkingArea.IntersectsWith(rect))
                    return true;
            }
            return false;
        }
    }
}
