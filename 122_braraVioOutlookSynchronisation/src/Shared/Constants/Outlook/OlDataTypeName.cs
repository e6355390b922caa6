/// <summary>
/// A constant class containing outlook and braraVio data types.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Outlook
{
    /// <summary>
    /// Textual representations of outlook and braraVio data types.
    /// </summary>
    public class OlDataTypeName
    {
        /// <summary>
        /// Short hand notation for an braraVio contact.
        /// </summary>
        public const string BraraVioContact = "braraVio.Contact";

        /// <summary>
        /// Short hand notation for an braraVio appointment.
        /// </summary>
        public const string BraraVioAppointment = "braraVio.Appointment";

        /// <summary>
        /// Short hand notation for an braraVio attachment.
        /// </summary>
        public const string BraraVioAttachment = "braraVio.Attachment";

        /// <summary>
        /// Short hand notation for an braraVio message.
        /// </summary>
        public const string BraraVioMessage = "braraVio.Message";
        
        /// <summary>
        /// Outlook task data type.
        /// </summary>
        public const string OutlookTask = "Task";
    }
}
