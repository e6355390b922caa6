/*
 * Names of Outlook item properties, spelled as the Outlook object model spells them, for reading
 * and writing item fields by name. Contact fields come first: company, business address, phones,
 * e-mail, person details. Appointment and meeting fields follow, and the item's identity and
 * change time come last.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class OlPropertyName
    {
        public const string CompanyName                     = "CompanyName";
        public const string BusinessAddressStreet           = "BusinessAddressStreet";
        public const string BusinessAddressPostalCode       = "BusinessAddressPostalCode";
        public const string BusinessAddressCity             = "BusinessAddressCity";
        public const string BusinessHomePage                = "BusinessHomePage";
        public const string BusinessTelephoneNumber         = "BusinessTelephoneNumber";
        public const string Business2TelephoneNumber        = "Business2TelephoneNumber";
        public const string BusinessFaxNumber               = "BusinessFaxNumber";
        public const string Email1Address                   = "Email1Address";
        public const string Body                            = "Body";
        public const string FirstName                       = "FirstName";
        public const string LastName                        = "LastName";
        public const string Birthday                        = "Birthday";
        public const string JobTitle                        = "JobTitle";
        public const string MobileTelephoneNumber           = "MobileTelephoneNumber";
        public const string HomeTelephoneNumber             = "HomeTelephoneNumber";
        /// <summary>
        /// Not an Outlook property name: a placeholder string of three question marks, kept among
        /// the names.
        /// </summary>
        public const string QuestionMarks                   = "???";
        public const string Title                           = "Title";
        public const string Organizer                       = "Organizer";
        /// <summary>
        /// Participant maps to RequiredAttendees only, so optional attendees and resources are not
        /// covered by this name.
        /// </summary>
        public const string Participant                     = "RequiredAttendees";
        public const string Subject                         = "Subject";
        public const string Start                           = "Start";
        /// <summary>
        /// Start comes in three forms: local time, UTC, and the time in the item's start time zone.
        /// End below mirrors them with its end time zone.
        /// </summary>
        public const string StartUTC                        = "StartUTC";
        public const string StartInStartTimeZone            = "StartInStartTimeZone";
        public const string End                             = "End";
        public const string EndUTC                          = "EndUTC";
        public const string EndInEndTimeZone                = "EndInEndTimeZone";
        /// <summary>
        /// EntryID identifies a stored item within its store; LastModificationTime is the time of
        /// its last change.
        /// </summary>
        public const string EntryId                         = "EntryID";
        public const string LastModificationTime            = "LastModificationTime";
    }
}
