/*
 * Registers RelayCommand as IRelayCommand with transient lifetime, so each resolution gets a new
 * command instance.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class CommandsInstaller
    {
        public static IServiceCollection CommandsInstall(this IServiceCollection services)
        {
            return services.AddTransient<IRelayCommand, RelayCommand>();
        }
    }
}
