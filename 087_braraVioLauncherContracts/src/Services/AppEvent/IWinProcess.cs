/*
 * Wraps process launching: an elevation check, an elevated start with arguments, a plain start and
 * a start that returns an int.
 */
namespace braraVio.Launcher.Contracts.Services.AppEvent;

public interface IWinProcess
{
    bool IsAdministrator { get;  }
    bool StartAsAdministrator(string path, string[] args);

    bool Start(string path);
    int StartOrgData(string exePath, string arguments);
}
