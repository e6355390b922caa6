/*
 * Places a control at the centre of a parent by subtracting half the control's size from half the
 * parent's size; integer division truncates odd sizes.
 */
using System.Drawing;
using System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    public static class SysControl
    {
        public static void Center(this Control parent, Control control)
        {
            var x = parent.Width / 2 - control.Width / 2;
            var y = parent.Height / 2 - control.Height / 2;

            control.Location = new Point(x, y);
        }
    }
}
