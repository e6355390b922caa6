/*
 * Gives each appointment property name as a string constant whose value equals its own name, so
 * callers can name a property without a bare literal.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    /// <summary>
    /// The appointment properties that field mappings name (their Outlook property names).
    /// </summary>
    public class OlItemFieldsAppointment
    {
        public const string Subject = "Subject";
        public const string Body = "Body";
        public const string Organizer = "Organizer";
        public const string RequiredAttendees = "RequiredAttendees";
        /// <summary>
        /// Start and End each come in three forms: the plain time, the UTC time, and the time in
        /// the item's own start or end time zone.
        /// </summary>
        public const string Start = "Start";
        public const string StartUTC = "StartUTC";
        public const string StartInStartTimeZone = "StartInStartTimeZone";
        public const string End = "End";
        public const string EndUTC = "EndUTC";
        public const string EndInEndTimeZone = "EndInEndTimeZone";
    }
}
