/*
 * Registers OrgPdfExtractor as the IOrgPdfExtractor implementation, and the container creates a
 * new instance each time it is resolved.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Infrastructure.Extract;
using braraVio.Tools.Pdf.Infrastructure.Extract;

namespace braraVio.Tools.Pdf.Infrastructure.Installers;

public static class ExtractInstaller
{
    public static IServiceCollection ExtractInstall(this IServiceCollection collection) 
        => collection.AddTransient<IOrgPdfExtractor, OrgPdfExtractor>();
}
