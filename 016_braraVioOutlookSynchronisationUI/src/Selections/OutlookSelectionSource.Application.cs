/*
 * Rebinds the selection source to another Outlook application. The handlers move from the old
 * active explorer to the new one, then listeners are told that the selection changed.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Selections
{
    /// <summary>
    /// Binds the selection source to Outlook's active explorer and follows its selection.
    /// </summary>
    internal sealed partial class OutlookSelectionSource
    {
        public void SetOutlookApplication(Application application)
        {
            // Unhooking first stops the old explorer from still calling the handlers after the
            // switch.
            if (ActiveExplorer != null)
            {
                ActiveExplorer.SelectionChange -= OnExplorerSelectionChanged;
                ActiveExplorer.AttachmentSelectionChange -= OnAttachmentSelectionChanged;
            }

            Application = application;
            // A null application leaves no explorer and no subscriptions.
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
