/*
 * Registers the search memory and the filing service for search and import configurations as
 * transient, so each resolution of either interface builds a new object rather than reusing one.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.Services.Filing;

namespace braraVio.Outlook.Synchronisation.Services.Installers
{
    public static class FilingsSInstaller
    {
        public static IServiceCollection FilingsSInstall(this IServiceCollection services)
        {
            return services.AddTransient<ISearchMemory, SearchMemory>()
                .AddTransient<IFilingService<SearchConfiguration, ImportConfiguration>, FilingService>();
        }
    }
}
