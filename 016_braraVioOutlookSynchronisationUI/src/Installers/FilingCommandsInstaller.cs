/*
 * Registers the filing commands. The connection command is a singleton that every consumer shares,
 * while create-record, focus-record and search are transient, so each resolution gets a new one.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Filing;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class FilingCommandsInstaller
    {
        /// <summary>
        /// The generic interfaces are closed over these exact DTO types, and a consumer must
        /// request the same type arguments to resolve them.
        /// </summary>
        public static IServiceCollection FilingCommandsInstall(this IServiceCollection services) =>
            services.AddSingleton<IConnectionCommand, ConnectionCommand>()
                    .AddTransient<ICreateRecordCommand<GroupInfo, SearchConfiguration, ImportConfiguration>, CreateRecordCommand>()
                    .AddTransient<IFocusRecordCommand, FocusRecordCommand>()
                    .AddTransient<ISearchCommand<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>, SearchCommand>();
    }

}
