/*
 * Data type names that tell the kinds of synced item apart. Five carry the braraVio. prefix, and
 * the task uses Outlook's plain Task. Note that BraraVioMeeting holds the AppointmentConfirmation
 * name.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class OlDataTypeName
    {
        public const string BraraVioContact     = "braraVio.Contact";
        public const string BraraVioAppointment = "braraVio.Appointment";
        public const string BraraVioMeeting     = "braraVio.AppointmentConfirmation";
        public const string BraraVioAttachment  = "braraVio.Attachment";
        public const string BraraVioMessage     = "braraVio.Message";
        public const string OutlookTask         = "Task";
    }
}
