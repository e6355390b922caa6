/*
 * Property names exchanged between the CRM and the Outlook side. orgID and orgTable name a record
 * and its table. The OSOLS_ entries hold sync settings such as paths, priority, auto start, the
 * appointment window and the log level.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Syncing
{
    public class OrgUserPropertyName
    {
        public const string OrgId                              = "orgID";
        public const string OrgTable                           = "orgTable";
        public const string GsOlsName                          = "GSOLS_Name";
        public const string OsOlsPriority                      = "OSOLS_Priority";
        public const string OsOlsContactPath                   = "OSOLS_ContactPath";
        public const string OsOlsAutoStart                     = "OSOLS_AutoStart";
        public const string OsOlsAppointmentPath               = "OSOLS_AppointmentPath";
        public const string OsOlsAppointmentsSyncPrq           = "OSOLS_AppointmentsSyncPrq";
        public const string OsOlsAppointmentsSyncPastDays      = "OSOLS_AppointmentsSyncPastDays";
        /// <summary>
        /// The stored name is shortened to Futr, unlike the constant's own name; every lookup uses
        /// the string exactly as written.
        /// </summary>
        public const string OsOlsAppointmentsSyncFutureDays    = "OSOLS_AppointmentsSyncFutrDays";
        public const string OsOlsLogLevel                      = "OSOLS_LogLevel";
        /// <summary>
        /// The entries from here on concern linked documents: saving them to the database, or to a
        /// default path and file.
        /// </summary>
        public const string SaveDocumentInDatabase             = "SaveDocumentInDatabase";
        public const string OrgDataLinkedDocDefaultPath        = "OrgDataLinkedDocDefaultPath";
        /// <summary>
        /// This entry has its own OSEMC_ prefix, unlike the OSOLS_ sync settings above.
        /// </summary>
        public const string OSEMC_SearchConfiguration          = "OSEMC_SearchConfiguration";
        public const string OrgDataLinkedDocDefaultPathPrq     = "OrgDataLinkedDocDefaultPathPrq";
        public const string OrgDataLinkedDocDefaultFilePrq     = "OrgDataLinkedDocDefaultFilePrq";
    }
}
