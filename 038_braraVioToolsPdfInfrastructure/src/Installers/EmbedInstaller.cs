/*
 * Registers OrgPdfInserter as the IOrgPdfInserter implementation, creating a new instance for
 * every resolution.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Infrastructure.Embed;
using braraVio.Tools.Pdf.Infrastructure.Embed;

namespace braraVio.Tools.Pdf.Infrastructure.Installers;

public static class EmbedInstaller
{
    public static IServiceCollection EmbedInstall(this IServiceCollection collection) 
        => collection.AddTransient<IOrgPdfInserter, OrgPdfInserter>();
}
