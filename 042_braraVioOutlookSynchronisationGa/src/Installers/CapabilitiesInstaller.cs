/*
 * Registers the five Outlook item capability wrappers (appointment, contact, report, message,
 * task) as transient services, so each resolution yields a new instance; returning the same
 * collection lets installer calls be chained.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.Gateways.Capabilities;

namespace braraVio.Outlook.Synchronisation.Gateways.Installers
{
    public static class CapabilitiesInstaller
    {
        public static IServiceCollection CapabilitiesInstall(this IServiceCollection services)
        {
            services.AddTransient<IOutlookAppointment, OutlookAppointment>();
            services.AddTransient<IOutlookContact, OutlookContact>();
            services.AddTransient<IOutlookReport, OutlookReport>();
            services.AddTransient<IOutlookMessage, OutlookMessage>();
            services.AddTransient<IOutlookTask, OutlookTask>();

            return services;
        }
    }
}
