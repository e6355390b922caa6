/*
 * Registers the COM connector class as the single IApplication instance when the shared service
 * container is built.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.Connector.Automation;

namespace braraVio.Outlook.Installers
{
    internal static class BaseInstaller
    {
        public static IServiceCollection BaseInstall(this IServiceCollection services) =>
            services.AddSingleton<IApplication, Application>();
    }
}
