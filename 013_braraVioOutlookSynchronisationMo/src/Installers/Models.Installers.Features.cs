using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;
using braraVio.Outlook.Synchronisation.Models.DTO.Feature;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for Features namespace
    /// </summary>
    public static class FeaturesInstaller
    {
        /// <summary>
        ///     Installs all the IFeatures* interfaces implementations
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection FeaturesInstall(this IServiceCollection services) =>
            services.AddTransient<IDeleteResult, DeleteResult>();
    }
}
