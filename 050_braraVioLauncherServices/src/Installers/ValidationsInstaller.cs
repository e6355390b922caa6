/*
 * Registers AppDiagnostic as the transient IAppDiagnostic through an IServiceCollection extension,
 * so each resolution gets a new instance, and returns the collection for chaining.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.Validation;
using braraVio.Launcher.Services.Validation;

namespace braraVio.Launcher.Services.Installers;

public static class ValidationsInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection ValidationsInstall() =>
         services
            .AddTransient<IAppDiagnostic, AppDiagnostic>();
   }
}
