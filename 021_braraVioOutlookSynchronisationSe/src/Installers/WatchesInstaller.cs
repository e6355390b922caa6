/*
 * Registers the execution timer as scoped, so code within one scope shares a single stopwatch
 * while separate scopes time independently.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using braraVio.Outlook.Synchronisation.Services.Watches;

namespace braraVio.Outlook.Synchronisation.Services.Installers
{
    public static class WatchesInstaller
    {
        public static IServiceCollection WatchesInstall(this IServiceCollection services)
        {
            return services.AddScoped<IExecutionTimer, ExecutionTimer>();
        }
    }
}
