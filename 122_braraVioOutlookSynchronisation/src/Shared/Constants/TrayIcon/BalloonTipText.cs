/// <summary>
/// A constant class containing string constants for the notify icon's balloon tip.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.TrayIcon
{
    /// <summary>
    /// Insert specific synchronization-wide information.
    /// </summary>
    public class BalloonTipText
    {
        /// <summary>
        /// The title of a message box or UI window that has no visible title bar.
        /// </summary>
        public const string Title = "braraVio Outlook Synchronisation";

        /// <summary>
        /// User defined information: The <see cref="Services.Modules.SyncDataDownload"/> task has been cancelled.
        /// </summary>
        public const string InitializationCancelled = "Die Initialisierung wurde abgebrochen.";

        /// <summary>
        /// User defined information: The <see cref="Services.Modules.SyncDataComparison"/> task has been cancelled.
        /// </summary>
        public const string ComparisonCancelled = "Der Vergleich wurde abgebrochen.";

        /// <summary>
        /// User defined information: The synchronization between Outlook Data and Org Data has been successfully completed.
        /// </summary>
        public const string SynchronizationComplete = "Die Synchronisation {0} ist abgeschlossen.\r\n";

        /// <summary>
        /// User defined information: The synchronization between Outlook Data and Org Data has been aborted.
        /// </summary>
        public const string SynchronizationAborted = "Die Synchronisation {0} wurde abgebrochen.\r\n";

        /// <summary>
        /// User defined information: The synchronization between Outlook Data and Org Data has been successfully completed.
        /// </summary>
        public const string SynchronizationResult = "Von insgesamt {0} Datensätzen wurden {1} geänderte Datensätze synchronisiert.";

        /// <summary>
        /// User defined information: Number of failed uploads.
        /// </summary>
        public const string RecordsSynchronizedError = "\r\n{0} Datensätze konnten aufgrund von Fehlern nicht synchronisiert werden.";
    }
}
