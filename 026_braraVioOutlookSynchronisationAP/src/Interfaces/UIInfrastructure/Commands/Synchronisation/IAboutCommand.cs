namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation
{
    /// <summary>
    /// Shows the version of the sync.
    /// </summary>
    public interface IAboutCommand : IBaseCommand
    {
    }
}
