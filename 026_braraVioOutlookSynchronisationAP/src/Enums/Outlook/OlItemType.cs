namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    /// <summary>
    /// Outlook item kinds; None is the zero default.
    /// </summary>
    public enum OlItemType
    {
        None,
        Contact,
        Appointment,
        Task,
        Email,
        // The spelling that callers use for this value.
        ContactItem = Contact,
        // The spellings of the Outlook add-in's automation object (046); a journal has no value
        // of its own.
        Contacts = Contact,
        Appointments = Appointment,
        Mail = Email,
        Journals = 5,
    }
}
