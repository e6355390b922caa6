/// <summary>
/// A constant class containing string constants for the notify icon.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.TrayIcon
{
    /// <summary>
    /// Insert specific notify icon information.
    /// </summary>
    public class NotifyIconText
    {
        /// <summary>
        /// DefaultValue: The notify icon's synchronization status.
        /// </summary>
        public const string Initial = "Aktueller Status der Synchronisation";

        /// <summary>
        /// String format: The notify icon's synchronization current status.
        /// </summary>
        public const string Current = "braraVio Outlook Sync\r\n{0}/{1} Datensätze synchronisiert.";
    }
}
