/*
 * Registers FileStore as IFileStore and ClipboardClient as IClipboardClient, both transient,
 * through an IServiceCollection extension that returns the collection so further installers can be
 * chained.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.SystemIO;
using braraVio.Launcher.Services.SystemIO;

namespace braraVio.Launcher.Services.Installers;

public static class SystemIOsInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection SystemIOsInstall() =>
         services
            .AddTransient<IFileStore, FileStore>()
            .AddTransient<IClipboardClient, ClipboardClient>();
   }
}
