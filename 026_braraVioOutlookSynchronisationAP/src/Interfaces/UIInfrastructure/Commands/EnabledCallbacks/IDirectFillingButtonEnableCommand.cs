namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks
{
    public interface IDirectFillingButtonEnableCommand : IBaseEnableCommand
    {
    }

    /// <summary>
    /// The older spelling that the MEF-exported command implements.
    /// </summary>
    public interface IDirectfillingButtonEnableCommand : IBaseEnableCommand
    {
    }
}
