/*
 * Registers three search commands, covering sender, recipient and both, as transient services
 * returned for chaining.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Searches;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class SearchesCommandsInstaller
    {
        /// <summary>
        /// Each injection of these interfaces receives its own new command instance.
        /// </summary>
        public static IServiceCollection SearchesCommandsInstall(this IServiceCollection services) =>
            services.AddTransient<ISearchBothCommand, SearchBothCommand>()
                .AddTransient<ISearchRecipientCommand, SearchRecipientCommand>()
                .AddTransient<ISearchSenderCommand, SearchSenderCommand>();
    }

}
