using System.Windows.Input;

namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;

/// <summary>
/// Usage dialog command that opens the log file.
/// </summary>
public interface IOpenLogCommand : IBaseCommand, ICommand
{
}
