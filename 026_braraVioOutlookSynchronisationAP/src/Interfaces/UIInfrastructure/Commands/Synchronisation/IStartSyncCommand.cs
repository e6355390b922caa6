namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation
{
    /// <summary>
    /// Starts a sync from the tray menu.
    /// </summary>
    public interface IStartSyncCommand : IBaseCommand
    {
    }
}
