using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing
{
    /// <summary>
    /// The ribbon's connection-state button: enabled while Outlook is connected to the CRM.
    /// </summary>
    public interface IConnectionCommand : ICommand
    {
    }
}
