/// <summary>
/// A constant class containing string constants for the notify icon context menu strip items.
/// </summary>
namespace braraVio.Outlook.Synchronisation.Shared.Constants.TrayIcon
{
    /// <summary>
    /// Insert specific notify icon strip menu item's information.
    /// </summary>
    public class StripMenuItemText
    {
        /// <summary>
        /// The synchronization strip menu item.
        /// </summary>
        public const string StartSynchronization = "Synchronisation starten";

        /// <summary>
        /// The cancellation strip menu item.
        /// </summary>
        public const string CancelSynchronization = "Synchronisation abbrechen";
        
        /// <summary>
        /// The about strip menu item.
        /// </summary>
        public const string AboutSynchronization = "Über";

        /// <summary>
        /// The exit/close strip menu item.
        /// </summary>
        public const string CloseTrayIcon = "Schließen";
    }
}
