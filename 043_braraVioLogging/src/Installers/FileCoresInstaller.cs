using braraVio.Logging.Services.Cores;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Logging.Installers;

public static class FileCoresInstaller
{
    /// <summary>Registers the writer of the log file.</summary>
    public static IServiceCollection FileCoresInstall(this IServiceCollection services)
        => services.AddSingleton<FileLogCore>();
}
