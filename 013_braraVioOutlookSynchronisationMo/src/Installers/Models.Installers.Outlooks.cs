using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for Outlook namespace
    /// </summary>
    public static class OutlooksInstaller
    {
        /// <summary>
        ///     Installs all the IOutlook* interfaces implementations
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection OutlooksInstall(this IServiceCollection services) =>
            services.AddTransient<ISyncedStatusResult, SyncedStatusResult>()
                .AddTransient<IOlRead, OlRead>();
    }
}
