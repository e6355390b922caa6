using System.Windows.Input;

namespace braraVio.Launcher.Contracts.UIInfrastructure.Commands;

/// <summary>
/// Usage dialog command that copies the log file path to the clipboard.
/// </summary>
public interface ICopyLogPathCommand : IBaseCommand, ICommand
{
}
