using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using braraVio.Tools.Pdf.Models.Config;

namespace braraVio.Tools.Pdf.Models.Installers;

public static class PdfConfigsInstaller
{
    /// <summary>
    /// Both registrations are transient, so every resolve returns a new instance and changes made
    /// to one are not seen by other consumers.
    /// </summary>
    public static IServiceCollection PdfConfigsInstall(this IServiceCollection collection)
    {
        _ = collection.AddTransient<IAppConfig, AppConfig>();
        _ = collection.AddTransient<IMetadataSection, MetadataSection>();

        return collection;
    }
}
