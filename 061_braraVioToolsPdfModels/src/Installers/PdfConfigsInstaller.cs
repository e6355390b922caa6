using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using braraVio.Tools.Pdf.Models.Config;

namespace braraVio.Tools.Pdf.Models.Installers;

public static class PdfConfigsInstaller
{
    /// <summary>
    /// Both registrations are singletons, so every resolve returns the same instance and changes made
    /// to it are seen by all consumers.
    /// </summary>
    public static IServiceCollection PdfConfigsInstall(this IServiceCollection collection)
    {
        _ = collection.AddSingleton<IAppConfig, AppConfig>();
        _ = collection.AddSingleton<IMetadataSection, MetadataSection>();

        return collection;
    }
}
