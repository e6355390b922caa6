/// <summary>
/// A constant class containing outlook property names.
/// </summary>
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Outlook
{
    /// <summary>
    /// Textual representations of the property names on a outlook item.
    /// </summary>
    /// <remarks>
    /// For more information regarding Outlook item properties, please refer to <see href="https://learn.microsoft.com/en-us/office/vba/api/overview/outlook/object-model#item">Outlook item types</see>.
    /// In order to get access to custom properties, first get the UserProperties collection of an Outlook item, next get a
    /// UserDefinedProperty object representing a single custom property from the UserProperties collection.
    /// </remarks>
    public class OlPropertyName
    {
        /// <summary>
        /// The company, the contact is working/affiliated with.
        /// </summary>
        public const  string CompanyName = "CompanyName";
        
        /// <summary>
        /// The street of a contact's business address.
        /// </summary>
        public const string BusinessAddressStreet = "BusinessAddressStreet";
        
        /// <summary>
        /// The postal code of a contact's business address.
        /// </summary>
        public const string BusinessAddressPostalCode = "BusinessAddressPostalCode";
        
        /// <summary>
        /// The city, as part of a contact's business address.
        /// </summary>
        public const string BusinessAddressCity = "BusinessAddressCity";
        
        /// <summary>
        /// The url of a contact's company's home page.
        /// </summary>
        public const string BusinessHomePage = "BusinessHomePage";
        
        /// <summary>
        /// The business phone number of a contact.
        /// </summary>
        public const string BusinessTelephoneNumber = "BusinessTelephoneNumber";
        
        /// <summary>
        /// The secondary business phone of a contact.
        /// </summary>
        public const string Business2TelephoneNumber = "Business2TelephoneNumber";
        
        /// <summary>
        /// The business fax number of a contact.
        /// </summary>
        public const string BusinessFaxNumber = "BusinessFaxNumber";
        
        /// <summary>
        /// The main business email of a contact.
        /// </summary>
        public const string Email1Address = "Email1Address";

        /// <summary>
        /// Contact body of the selected outlook item.
        /// </summary>
        /// <remarks>
        /// Applicable in <see cref="Microsoft.Office.Interop.Outlook.ContactItem"/>, 
        /// and <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </remarks>
        public const string Body = "Body";
        
        /// <summary>
        /// The first (or given) name of a contact.
        /// </summary>
        public const string FirstName = "FirstName";
        
        /// <summary>
        /// The last (or family) name of a contact.
        /// </summary>
        public const string LastName = "LastName";

        /// <summary>
        /// The birth date of a contact.
        /// </summary>
        public const string Birthday = "Birthday";
        
        /// <summary>
        /// The business job/work title of a contact.
        /// </summary>
        public const string JobTitle = "JobTitle";
        
        /// <summary>
        /// The mobile phone number of a contact.
        /// </summary>
        public const string MobileTelephoneNumber = "MobileTelephoneNumber";
        
        /// <summary>
        /// The home phone number of a contact.
        /// </summary>
        public const string HomeTelephoneNumber = "HomeTelephoneNumber";

        /// <summary>
        /// A placeholder made of question marks.
        /// </summary>
        public const string QuestionMarks = "???";
        
        /// <summary>
        /// Set or returns a secondary title for the selected <see cref="Microsoft.Office.Interop.Outlook.ContactItem"/>.
        /// </summary>
        public const string Title = "Title";
        
        /// <summary>
        /// Returns the organizer of the selected <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </summary>
        public const string Organizer = "Organizer";
        
        /// <summary>
        /// Set or returns the required attendees of the selected <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </summary>
        public const string Participant = "RequiredAttendees";
        
        /// <summary>
        /// The Outlook subject represents the title of an appointment.
        /// </summary>
        public const string Subject = "Subject";

        /// <summary>
        /// The start date/time of the specified <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </summary>
        public const string Start = "Start";
        
        /// <summary>
        /// <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem.StartUTC"/>
        /// </summary>
        public const string StartUTC = "StartUTC";
        
        /// <summary>
        /// <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem.StartInStartTimeZone"/>
        /// </summary>
        public const string StartInStartTimeZone = "StartInStartTimeZone";
       
        /// <summary>
        /// The end date/time of the specified <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem"/>.
        /// </summary>
        public const string End = "End";
        
        /// <summary>
        /// <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem.EndUTC"/>
        /// </summary>
        public const string EndUTC = "EndUTC";
        
        /// <summary>
        /// <see cref="Microsoft.Office.Interop.Outlook.AppointmentItem.EndInEndTimeZone"/>
        /// </summary>
        public const string EndInEndTimeZone = "EndInEndTimeZone";

        /// <summary>
        /// The MAPI entry identifier of the selected objects.
        /// </summary>
        public const string EntryId = "EntryID";
        
        /// <summary>
        /// Contains time stamp of last modification.
        /// </summary>
        public const string LastModificationTime = "LastModificationTime";
    }
}
