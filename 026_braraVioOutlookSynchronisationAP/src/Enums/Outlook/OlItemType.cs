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
    }
}
