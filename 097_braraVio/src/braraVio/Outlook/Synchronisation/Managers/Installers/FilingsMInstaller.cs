/*
 * Registers StructuredTableProvider as a singleton for IStructuredTableProvider closed over
 * SearchConfiguration and ImportConfiguration, so one instance, and any state it holds, is shared
 * by every consumer for the container's lifetime; the collection is returned for chaining.
 */
using JetBrains.Annotations;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.Managers.Filing;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.Managers.Installers
{
    [UsedImplicitly]
    public static class FilingsMInstaller
    {
        /// <summary>
        /// Filingses the install.
        /// </summary>
        /// <param name="services">The services.</param>
        public static IServiceCollection FilingsMInstall(this IServiceCollection services)
        {
            return services.AddSingleton<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>, StructuredTableProvider>();
        }
    }
}
