/*
 * Registers the JSON configuration provider as a singleton, so the configuration files are read
 * and built once per container, in its constructor.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Services.Providers;
using braraVio.Tools.Pdf.Services.Providers;

namespace braraVio.Tools.Pdf.Services.Installers;

public static class ProvidersInstaller
{
    public static IServiceCollection ProvidersInstall(this IServiceCollection collection)
    {
        return collection.AddSingleton<IJsonConfigurations, JsonConfigurations>();
    }
}
