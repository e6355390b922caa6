/*
 * Registers OutlookSelectionSource as the single IElementSelectionSource that every consumer
 * shares for the container's lifetime.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Selections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class SelectionsUiInstaller
    {
        public static IServiceCollection SelectionsUiInstall(this IServiceCollection services) =>
            services.AddSingleton<IElementSelectionSource, OutlookSelectionSource>();
    }

}
