using System.Windows.Input;

namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;

/// <summary>
/// Usage dialog command that opens the folder that holds the log file.
/// </summary>
public interface IOpenLogFolderCommand : IBaseCommand, ICommand
{
}
