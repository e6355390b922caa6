/*
 * Registers the synchronisation commands. Start-sync is a singleton, so any state it keeps is seen
 * by every consumer, while cancel, close-notify-icon and about are created anew on each
 * resolution.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Synchronisation;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class SynchronisationCommandsInstaller
    {
        public static IServiceCollection SynchronisationCommandsInstall(this IServiceCollection services) =>
            services.AddSingleton<IStartSyncCommand, StartSyncCommand>()
                    .AddTransient<ICancelSyncCommand, CancelSyncCommand>()
                    .AddTransient<ICloseNotifyIconCommand, CloseNotifyIconCommand>()
                    .AddTransient<IAboutCommand, AboutCommand>();
    }

}
