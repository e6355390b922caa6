/*
 * Registers the instance factory as one shared object for the whole container and returns the
 * collection so further registrations can be chained.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Services.Factories;

namespace braraVio.Outlook.Synchronisation.Services.Installers
{
    public static class FactoriesInstaller
    {
        public static IServiceCollection FactoriesInstall(this IServiceCollection services)
        {
            return services.AddSingleton<IInstanceFactory, InstanceFactory>();
        }
    }
}
