namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections
{
    /// <summary>
    /// The sync of Outlook contacts with CRM tables.
    /// </summary>
    public interface IOlContactItem : ISyncable
    {
    }
}
