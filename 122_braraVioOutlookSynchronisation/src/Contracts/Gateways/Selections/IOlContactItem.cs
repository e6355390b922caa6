namespace braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections
{
    /// <summary>
    /// The sync of Outlook contacts with the CRM's address and contact person tables.
    /// </summary>
    public interface IOlContactItem : ISyncable
    {
    }

    /// <summary>
    /// The sync of Outlook appointments with the CRM's activities.
    /// </summary>
    public interface IOlAppointmentItem : ISyncable
    {
    }

    /// <summary>
    /// The sync of Outlook tasks (not implemented by the engine).
    /// </summary>
    public interface IOlTaskItem : ISyncable
    {
    }
}
