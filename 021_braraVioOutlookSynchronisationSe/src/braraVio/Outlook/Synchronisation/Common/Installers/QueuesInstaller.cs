/*
 * Registers the producer-consumer queue as transient, so each resolution gets its own collection,
 * which must be started with Init before queued work runs.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Queues;
using braraVio.Outlook.Synchronisation.Services.Queues;

namespace braraVio.Outlook.Synchronisation.Common.Installers
{
    public static class QueuesInstaller
    {
        public static IServiceCollection QueuesInstall(this IServiceCollection services)
        {
            return services.AddTransient<IOrgProducerConsumerQueue, ProducerConsumerQueue>();
        }
    }
}
