namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation
{
    /// <summary>
    /// Hides the tray icon.
    /// </summary>
    public interface ICloseNotifyIconCommand : IBaseCommand
    {
    }
}
