using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;

namespace braraVio.Outlook.Synchronisation.Common.Installers;

/// <summary>
///     Installer for the service collection to register comparer services.
/// </summary>
public static class ComparersInstaller
{
    /// <summary>
    ///     Registers the comparer services such as OlAppointmentComparer and OlContactComparer.
    /// </summary>
    /// <param name="services">The service collection to register the comparer services with.</param>
    /// <returns>The service collection with the registered comparer services.</returns>
    public static IServiceCollection ComparersInstall(this IServiceCollection services)
    {
        // Transient registration gives every resolve a new comparer, so the Arguments set on one
        // instance are not shared.
        return services.AddTransient<IOlAppointmentComparer, OlAppointmentComparer>()
            .AddTransient<IOlContactComparer, OlContactComparer>();
    }
}
