/// <summary>
/// A constant class containing Outlook user-defined property names.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Syncing
{
    /// <summary>
    /// User-defined <see cref="Microsoft.Office.Interop.Outlook.UserDefinedProperty.Name"/> to optimally customize the user or organizer according to the situation.
    /// </summary>
    /// <remarks>
    /// For more information regarding user-defined-properties in outlook, please refer to <see href="https://learn.microsoft.com/en-us/office/vba/api/outlook.outlookitem.userproperties">Local User Properties</see>,
    /// and <see href="https://learn.microsoft.com/en-us/office/vba/api/outlook.folder.userdefinedproperties#remarks">Microsoft Outlook 2010 custom properties</see>.
    /// </remarks>
    public class SyncingUserPropertyName
    {
        /// <summary>
        /// The record identifier of the synchronized data set.
        /// </summary>
        public const string OrgId = "orgID";

        /// <summary>
        /// Orgnice table of the verified data set.
        /// </summary>
        public const string OrgTable = "orgTable";

        /// <summary>
        /// Activates priority based sync in the database.
        /// </summary>
        public const string OsOlsPriority = "OSOLS_Priority";

        /// <summary>
        /// Sets a folder in Outlook that your contacts are mapped to.
        /// </summary>
        public const string OsOlsContactPath = "OSOLS_ContactPath";

        /// <summary>
        /// Defines a database user's autostart on login.
        /// </summary>
        public const string OsOlsAutoStart = "OSOLS_AutoStart";

        /// <summary>
        /// Sets a folder in Outlook that your activities are mapped to.
        /// </summary>
        public const string OsOlsAppointmentPath = "OSOLS_AppointmentPath";

        /// <summary>
        /// Synchronization of activities for favorite address only.
        /// </summary>
        public const string OsOlsAppointmentsSyncPrq = "OSOLS_AppointmentsSyncPrq";

        /// <summary>
        /// Duration of the synchronization interval in the past (30=30 days past + 365 days future).
        /// </summary>
        public const string OsOlsAppointmentsSyncPastDays = "OSOLS_AppointmentsSyncPastDays";

        /// <summary>
        /// Duration of the synchronization interval in the future (365=30 days past + 365 days future).
        /// </summary>
        public const string OsOlsAppointmentsSyncFutureDays = "OSOLS_AppointmentsSyncFutrDays";

        /// <summary>
        /// Determining whether a document should be stored in the database, and if yes, then send it to the Windows temporary folder (\temp).
        /// </summary>
        public const string SaveDocumentInDatabase = "SaveDocumentInDatabase";

        /// <summary>
        /// Defines the path where a select document has been saved.
        /// </summary>
        public const string OrgDataLinkedDocDefaultPath = "OrgDataLinkedDocDefaultPath";

        /// <summary>
        /// Defines the search configuration.
        /// </summary>
        public const string OSEMC_SearchConfiguration = "OSEMC_SearchConfiguration";

        /// <summary>
        /// Defines the path where a select document has been saved with priority.
        /// </summary>
        public const string OrgDataLinkedDocDefaultPathPrq = "OrgDataLinkedDocDefaultPathPrq";

        /// <summary>
        /// Defines the path for the email SecondTo to an additional email repository.
        /// </summary>
        public const string OrgDataLinkedDocDefaultFilePrq = "OrgDataLinkedDocDefaultFilePrq";
    }
}
