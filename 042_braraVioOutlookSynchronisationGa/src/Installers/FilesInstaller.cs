/*
 * Registers the meeting, attachment and vCard attachment wrappers as transient services; an
 * OutlookAttachment resolved this way has no attachment yet and becomes a real wrapper through its
 * CreateItem.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files;
using braraVio.Outlook.Synchronisation.Gateways.Files;

namespace braraVio.Outlook.Synchronisation.Gateways.Installers
{
    public static class FilesInstaller
    {
        public static IServiceCollection FilesInstall(this IServiceCollection services)
        {
            services.AddTransient<IOutlookMeeting, OutlookMeeting>();
            services.AddTransient<IOutlookAttachment, OutlookAttachment>();
            services.AddTransient<IOlVCardAttachment, OutlookVCardAttachment>();
            return services;
        }
    }
}
