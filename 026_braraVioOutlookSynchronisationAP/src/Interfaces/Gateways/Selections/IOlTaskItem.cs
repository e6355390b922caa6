namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections
{
    /// <summary>
    /// The sync of Outlook tasks with CRM tables.
    /// </summary>
    public interface IOlTaskItem : ISyncable
    {
    }
}
