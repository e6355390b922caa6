using Microsoft.Extensions.DependencyInjection;

using braraVio.Launcher.Contracts.Launcher.Startup;
using braraVio.Launcher.Startup;

namespace braraVio.Launcher.Installers;

/// <summary>Service collection <see cref="IServiceCollection"/> extension methods.</summary>
public static class StartupsInstaller
{
    /// <summary>Installs all startup services for the application into the provided service collection.</summary>
    /// <param name="services">The service collection (<see cref="IServiceCollection" />) to which the startup services will be
    /// added.</param>
    public static IServiceCollection StartupsInstall(this IServiceCollection services) {
        // Transient, so each resolve creates a new launcher; App resolves it only once per run.
        _ = services.AddTransient<ILauncherApplication, LauncherApplication>();
        return services;
    }
}
