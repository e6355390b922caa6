/*
 * Registers UserNotificator as IUserNotificator and DiagnosticsNotificator as
 * IDiagnosticsNotificator, both transient, through an IServiceCollection extension that returns
 * the collection for chaining.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.UI;
using braraVio.Launcher.Services.UI;

namespace braraVio.Launcher.Services.Installers;

public static class UIsInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection UIsInstall() =>
         services
            .AddTransient<IUserNotificator, UserNotificator>()
            .AddTransient<IDiagnosticsNotificator, DiagnosticsNotificator>();
   }
}
