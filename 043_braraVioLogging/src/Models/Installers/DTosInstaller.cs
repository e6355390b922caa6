using braraVio.Logging.Contracts.Models.DTO;
using braraVio.Logging.Models.DTO;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Logging.Models.Installers;

public static class DTosInstaller
{
    /// <summary>
    /// Registers the one log context of the process; a caller that passes no name stamps it later
    /// (the PDF tool does so in its BaseInstall).
    /// </summary>
    public static IServiceCollection DTosInstall(this IServiceCollection services, string appName = null, string appVersion = null)
        => services.AddSingleton<ILogContext>(_ => new LogContext { AppName = appName, AppVersion = appVersion });
}
