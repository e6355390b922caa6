namespace braraVio.ePost.Filing
{
    /// <summary>
    /// A vCard attached to a mail: it carries the contact data type but is filed like any other
    /// item instead of being synchronised (FilingService).
    /// </summary>
    public interface IOlVCardAttachment : IFileable
    {
    }
}
