/*
 * Extension helpers for UI threading and layout: SmartInvokeAsync marshals work to a WPF control's
 * dispatcher thread, and CenterParent centers a WinForms control inside its parent.
 */
using System;
using System.Windows.Controls;
using System.Threading;

namespace braraVio.Preview
{
    static class ControlExtensions
    {
        /// <summary>
        /// Runs the action inline when already on the dispatcher's thread; otherwise it is queued
        /// with BeginInvoke and the caller does not wait for it.
        /// </summary>
        public static void SmartInvokeAsync(this Control control, Action action)
        {
            if (Thread.CurrentThread == control.Dispatcher.Thread)
                action();

            else
                control.Dispatcher.BeginInvoke(action);
        }

        public static void CenterParent(this System.Windows.Forms.Control control, System.Windows.Forms.Control parent)
        {
            control.Anchor = System.Windows.Forms.AnchorStyles.None;
            // With parent width 400 and control width 100, Left becomes 200 - 50 = 150.
            control.Left = parent.Width / 2 - control.Width / 2;
            control.Top = parent.Height / 2 - control.Height / 2;
            control.Refresh();
        }
    }
}
