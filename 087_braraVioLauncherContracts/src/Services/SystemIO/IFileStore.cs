/*
 * File checks and cleanup. By default, DeleteOlderThan targets "*.log" files and keeps 30 days.
 * Exists and CanRead hand back an error message through an out parameter.
 */
namespace braraVio.Launcher.Contracts.Services.SystemIO;

public interface IFileStore
{
    void DeleteOlderThan(string directory, int daysToKeep = 30,
                              string searchPattern = "*.log");
    bool Exists(string fileName, out string errorMessage);
     bool CanRead(string fileName,out string errorMessage);

}
