using System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

/// <summary>
///     System extension methods for the <see cref="Control" /> class.
/// </summary>
public static class SysControl
{
    /// <summary>
    ///     Centers a control within a parent control.
    /// </summary>
    /// <param name="parent">The parent control.</param>
    /// <param name="control">The control to be centered.</param>
    public static void Center(this Control parent, Control control)
    {
        // Integer division rounds down. A control larger than its parent gets a negative position.
        var left = parent.Width / 2 - control.Width / 2;
        var top = parent.Height / 2 - control.Height / 2;
        control.Location = new global::System.Drawing.Point(left, top);
    }
}
