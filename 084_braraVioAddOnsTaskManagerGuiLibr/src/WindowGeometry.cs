namespace braraVio.AddOns.TaskManager.Gui.Library
{
  using System.Windows;

  /// <summary>
  /// Helper to store and restore the geometry of a window.
  /// </summary>
  internal static class WindowGeometry
  {
    /// <summary>
    /// Sets the geometry of Window object.
    /// </summary>
    /// <param name="thisWindowGeometry">The window geometry string.</param>
    /// <param name="windowIn">The inbound Window.</param>
    public static void GeometryFromString(string thisWindowGeometry, ref Window windowIn)
    {
      // With no saved geometry, the window is centered in the normal state.
      if (string.IsNullOrEmpty(thisWindowGeometry))
      {
        windowIn.WindowStartupLocation = WindowStartupLocation.CenterScreen;
        windowIn.WindowState = WindowState.Normal;
        return;
      }

      // The format is "left|top|width|height|state", as written by GeometryToString. A string with
      // fewer than five parts throws IndexOutOfRangeException.
      string[] geomAr = thisWindowGeometry.Split('|');
      string windowState = geomAr[4];

      if (windowState == "Normal")
      {
        double left, top, width, height;

        // A field that does not parse falls back to its default. Doubles such as "100.5" are
        // parsed with the current culture, as they are written by GeometryToString.
        if (!double.TryParse(geomAr[0], out left))
        {
          left = 193;
        }

        if (!double.TryParse(geomAr[1], out top))
        {
          top = 125;
        }

        if (!double.TryParse(geomAr[2], out width) || double.IsNaN(width))
        {
          width = 342;
        }

        if (!double.TryParse(geomAr[3], out height) || double.IsNaN(height))
        {
          height = 600;
        }

        // If no part of the saved area is on any monitor, nothing is set and the window keeps its
        // own startup placement.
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
      else if (windowState == "Maximized")
      {
        // Places the window on the primary screen area before it is maximized.
        windowIn.Left = 100;
        windowIn.Top = 100;
        windowIn.WindowStartupLocation = WindowStartupLocation.Manual;
        windowIn.WindowState = WindowState.Maximized;
      }
    }

    /// <summary>
    /// Gets the window geometry string of Window object.
    /// </summary>
    /// <param name="window">The window.</param>
    /// <returns>Returns the geometry string.</returns>
    public static string GeometryToString(Window window)
    {
      // Doubles are formatted with the current culture, which is also used to parse them on
      // restore.
      string geomString = $"{window.Left}|{window.Top}|{window.Width}|{window.Height}|{window.WindowState}";

      return geomString;
    }

    private static bool IsVisibleOnAnyScreen(int left, int top, int width, int height)
    {
      bool result = false;

      // Compares with the bounding rectangle of all monitors, so a window in a gap between
      // monitors of different sizes still counts as visible.
      System.Drawing.Rectangle windowRect = new System.Drawing.Rectangle(left, top, width, height);
      System.Drawing.Rectangle allMonitorsRect = new System.Drawing.Rectangle(
        System.Convert.ToInt32(SystemParameters.VirtualScreenLeft),
        System.Convert.ToInt32(SystemParameters.VirtualScreenTop),
        System.Convert.ToInt32(SystemParameters.VirtualScreenWidth),
        System.Convert.ToInt32(SystemParameters.VirtualScreenHeight)
        );

      if (allMonitorsRect.IntersectsWith(windowRect))
      {
        result = true;
      }

      return result;
    }
  }
}
