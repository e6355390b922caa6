using Microsoft.Extensions.DependencyInjection;

using braraVio.Launcher.Contracts.Launcher.Views;
using braraVio.Launcher.Views;

namespace braraVio.Launcher.Installers;

/// <summary>Service collection <see cref="IServiceCollection"/> extension methods.</summary>
public static class ViewsInstaller
{
    /// <summary>Installs the UsageView view and registers it with the application's services.</summary>
    /// <param name="services">The service collection to which the UsageView view will be added.</param>
    public static IServiceCollection ViewsInstall(this IServiceCollection services) {
        // Transient, so every resolve returns a new window; this matters because a WPF window
        // cannot be shown again once it has been closed.
        _ = services.AddTransient<IUsageView, UsageView>();
        return services;
    }
}
