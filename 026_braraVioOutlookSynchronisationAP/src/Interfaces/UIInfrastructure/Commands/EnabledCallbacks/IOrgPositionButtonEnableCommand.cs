/*
 * Empty marker that names the enable check of the OrgPosition button.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks
{
    public interface IOrgPositionButtonEnableCommand : IBaseEnableCommand
    {
    }
}
