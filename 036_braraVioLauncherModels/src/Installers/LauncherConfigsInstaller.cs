using braraVio.Launcher.Models.Config;
using braraVio.Logging.Contracts.Models.Config;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Launcher.Models.Installers;

/// <summary>
/// Provides methods to install and register configuration services in the dependency injection container.
/// </summary>
public static class LauncherConfigsInstaller
    {
    // Installs configuration-related services into the provided service collection.
    public static IServiceCollection LauncherConfigsInstall(this IServiceCollection services)
        => services.AddSingleton<IAppConfig, AppConfig>();
    }
