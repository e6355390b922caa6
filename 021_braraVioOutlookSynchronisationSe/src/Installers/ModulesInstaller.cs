/*
 * Registers the four synchronisation stages (download, reload, comparison and save), each closed
 * over ISyncable, as transient services that callers resolve separately.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Modules;
using braraVio.Outlook.Synchronisation.Services.Modules;

namespace braraVio.Outlook.Synchronisation.Services.Installers
{
    public static class ModulesInstaller
    {
        public static IServiceCollection ModulesInstall(this IServiceCollection services)
        {
            // Transient lifetime carries no state between runs here, because none of these module
            // classes or their shared base declares any fields.
            return services.AddTransient<ISyncDataDownload<ISyncable>, SyncDataDownload>()
                    .AddTransient<ISyncDataReload<ISyncable>, SyncDataReload>()
                    .AddTransient<ISyncDataComparison<ISyncable>, SyncDataComparison>()
                        .AddTransient<ISyncDataSave<ISyncable>, SyncDataSave>();
        }
    }
}
