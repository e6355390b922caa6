using System.Windows.Input;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks
{
    /// <summary>
    /// Decides whether a ribbon button is enabled for the current selection.
    /// </summary>
    public interface IBaseEnableCommand : ICommand, IInitializable
    {
    }
}
