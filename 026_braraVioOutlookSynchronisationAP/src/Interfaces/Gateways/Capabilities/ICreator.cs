namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    /// <summary>
    /// Wraps an Outlook item as a fileable.
    /// </summary>
    public interface ICreator<out T, in TItem>
    {
        T CreateItem(TItem item);
    }
}
