/*
 * Supplies the PDF tool's settings, with their logging and e-invoice metadata sections.
 */
using braraVio.Tools.Pdf.Contracts.Models.Config;

namespace braraVio.Tools.Pdf.Contracts.Services.Providers;

public interface IJsonConfigurations
{
    IAppConfig GetAppConfig();
}
