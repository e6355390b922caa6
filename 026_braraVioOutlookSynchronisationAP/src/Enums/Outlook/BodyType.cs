namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    /// <summary>
    /// Body format of a mail item.
    /// </summary>
    public enum BodyType
    {
        HTML,
        TXT,
        // The spelling that the mail builder uses.
        Text = TXT,
    }
}
