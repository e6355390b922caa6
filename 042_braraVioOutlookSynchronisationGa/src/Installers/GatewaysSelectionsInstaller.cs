/*
 * Registers the task, appointment and contact selection items as transient services, so each
 * resolution creates a new instance; returning the collection lets installer calls be chained.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Gateways.Selections;

namespace braraVio.Outlook.Synchronisation.Gateways.Installers
{
    public static class GatewaysSelectionsInstaller
    {
        public static IServiceCollection GatewaysSelectionsInstall(this IServiceCollection services)
        {
            services.AddTransient<IOlTaskItem, OlTaskItem>();
            services.AddTransient<IOlAppointmentItem, OlAppointmentItem>();
            services.AddTransient<IOlContactItem, OlContactItem>();

            return services;
        }
    }
}
