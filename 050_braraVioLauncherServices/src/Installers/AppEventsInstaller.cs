/*
 * Registers WinProcess as the transient IWinProcess through an IServiceCollection extension, so
 * every resolution gets a new instance, and returns the collection for chaining.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.AppEvent;
using braraVio.Launcher.Services.AppEvent;

namespace braraVio.Launcher.Services.Installers;

public static class AppEventsInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection AppEventsInstall() =>
         services
            .AddTransient<IWinProcess, WinProcess>();
   }
}
