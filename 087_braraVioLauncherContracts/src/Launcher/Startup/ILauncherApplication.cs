/*
 * Launcher entry contract. Run takes the command-line arguments and returns an int result.
 */
namespace braraVio.Launcher.Contracts.Launcher.Startup;
public interface ILauncherApplication
{
    int Run(string[] args);
}
