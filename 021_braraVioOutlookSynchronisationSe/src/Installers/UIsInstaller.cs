/*
 * Registers the dispatcher service as a singleton, so the thread it records on construction is
 * whichever thread first resolves it from the container.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.Services.UI;

namespace braraVio.Outlook.Synchronisation.Services.Installers
{
    public static class UIsInstaller
    {
        public static IServiceCollection UIsInstall(this IServiceCollection services)
        {
            return services.AddSingleton<IDispatcherService, DispatcherService>();
        }
    }
}
