using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;

namespace braraVio.Outlook.Connector.Installers
{
    /// <summary>
    /// Registers the add-in's own parts, the last installer of the Bootstrapper: the automation
    /// object that CRM macros call, the ribbon and the add-in's WPF application. Each lives as long
    /// as the add-in.
    /// </summary>
    internal static class BaseInstaller
    {
        public static IServiceCollection BaseInstall(this IServiceCollection services) =>
            services.AddSingleton<IComApplication, Automation.Application>()
                    .AddSingleton<Ribbon>()
                    .AddSingleton<App>();
    }
}
