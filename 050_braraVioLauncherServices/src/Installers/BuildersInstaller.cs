/*
 * Registers TextBuilder as the singleton ITextBuilder through an IServiceCollection extension, so
 * one instance is shared per container, and returns the collection for chaining.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.Builders;
using braraVio.Launcher.Services.Builders;

namespace braraVio.Launcher.Services.Installers;

public static class BuildersInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection BuildersInstall() =>
         services
            .AddSingleton<ITextBuilder, TextBuilder>();
   }
}
