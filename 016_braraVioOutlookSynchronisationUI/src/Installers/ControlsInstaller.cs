/*
 * Registers the licence, task-pane and archiving controls as singletons, so every consumer of one
 * container shares a single instance of each control.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Controls;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class ControlsInstaller
    {
        public static IServiceCollection ControlsInstall(this IServiceCollection services)
        {
            // ArchivingControl is exposed only through the generic interface closed over the same
            // five model types that the filing context uses.
            return services

                .AddSingleton<IMissingLicenceControl, MissingLicenceControl>()

                .AddSingleton<IFilingTaskPane, FilingTaskPane>()
                
                .AddSingleton<IArchivingControl<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>, ArchivingControl>();
        }
    }
}
