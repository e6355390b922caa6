using System.Drawing;
using System.Windows.Forms;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Contains extensions for controls
    /// </summary>
    public static class ControlExtensions
    {
        /// <summary>
        /// Positions the control on the given parent in the center.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="control">The control.</param>
        public static void Center(this Control parent, Control control)
        {
            // Integer division rounds each half down, so a 101-wide parent and a 50-wide control
            // give x = 50 - 25 = 25. A control larger than the parent gets a negative offset.
            control.Location = new Point((parent.Width / 2) - (control.Width / 2), (parent.Height / 2) - (control.Height / 2));
        }
    }
}
