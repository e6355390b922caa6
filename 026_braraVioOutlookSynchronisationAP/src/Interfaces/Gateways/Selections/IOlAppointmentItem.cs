namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections
{
    /// <summary>
    /// The sync of Outlook appointments with CRM tables.
    /// </summary>
    public interface IOlAppointmentItem : ISyncable
    {
    }
}
