/*
 * Registers Application as the singleton implementation of IApplication in a service collection.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.COM;

namespace braraVio.Tools.Pdf.Installers
{
    public static class AppTestInstaller
    {
        public static IServiceCollection AppTestInstall(this IServiceCollection services)
        {
            return services.AddSingleton<IApplication, Application>();
        }
    }
}
