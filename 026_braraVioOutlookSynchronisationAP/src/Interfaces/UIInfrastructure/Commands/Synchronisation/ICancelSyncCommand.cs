namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation
{
    /// <summary>
    /// Cancels the running sync.
    /// </summary>
    public interface ICancelSyncCommand : IBaseCommand
    {
    }
}
