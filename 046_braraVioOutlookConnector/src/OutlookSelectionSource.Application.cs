using outlookInterop = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector
{
    public sealed partial class OutlookSelectionSource
    {
        /// <summary>
        /// Follows the active explorer of the application: its selection and attachment selection
        /// changes are passed on as SelectionChanged, which is raised once for the new explorer.
        /// </summary>
        public void SetOutlookApplication(outlookInterop.Application application)
        {
            if (ActiveExplorer != null)
            {
                ActiveExplorer.SelectionChange -= OnExplorerSelectionChanged;
                ActiveExplorer.AttachmentSelectionChange -= OnAttachmentSelectionChanged;
            }

            Application = application;
            ActiveExplorer = application?.ActiveExplorer();

            if (ActiveExplorer != null)
            {
                ActiveExplorer.SelectionChange += OnExplorerSelectionChanged;
                ActiveExplorer.AttachmentSelectionChange += OnAttachmentSelectionChanged;
            }

            OnSelectionChanged(System.EventArgs.Empty);
        }
    }
}
