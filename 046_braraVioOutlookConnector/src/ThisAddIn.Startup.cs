using System;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// The other half of ThisAddIn: the members that the VSTO designer declares (the host's
    /// Application, the task panes, the missing value), the add-in's provider and its start.
    /// </summary>
    public sealed partial class ThisAddIn
    {
        private static readonly IServiceProvider Provider;

        private object missing;

        internal Microsoft.Office.Interop.Outlook.Application Application;

        internal CustomTaskPaneCollection CustomTaskPanes;

        /// <summary>The explorer that holds the task pane.</summary>
        private Explorer _activeExporer;

        [DllImport("user32.dll", SetLastError = true)]
        private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

        /// <summary>
        /// Startup: the pane in the active explorer, the selection source on Outlook, Outlook's
        /// events, the saved settings.
        /// </summary>
        private void OnStartup(object sender, EventArgs e)
        {
            Init();
        }

        /// <summary>
        /// When Outlook quits, the settings are saved and the add-in's WPF application ends.
        /// </summary>
        private void HookUpOutlookEvents()
        {
            ((ApplicationEvents_11_Event)Application).Quit += OnOutlookQuit;
        }
    }
}
