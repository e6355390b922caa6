/*
 * Groups the PDF metadata settings and the logging settings into one configuration object behind
 * the IAppConfig contract.
 */
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using IAppConfig = braraVio.Tools.Pdf.Contracts.Models.Config.IAppConfig;

namespace braraVio.Tools.Pdf.Models.Config;

internal class AppConfig : IAppConfig
{
    /// <summary>
    /// default! leaves both sections null after construction, so they must be assigned before being
    /// read.
    /// </summary>
    public IMetadataSection Metadata { get; set; } = default!;
    public ILoggingSection Logging { get; set; } = default!;
}
