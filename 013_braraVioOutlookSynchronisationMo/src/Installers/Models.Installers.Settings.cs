using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
using braraVio.Outlook.Synchronisation.Models.Config.Settings;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for application settings stuff
    /// </summary>
    public static class SettingsInstaller
    {
        /// <summary>
        ///     Installs the application settings divers properties
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection SettingsInstall(this IServiceCollection services) =>
            services.AddSingleton<IAddInSettings, AddInSettings>();
    }
}
