namespace braraVio.Tools.Pdf.Contracts.Models.Config;

/// <summary>
/// The PDF tool's settings, bound from Files\configurations*.json: the logging section of
/// braraVio.Logging plus the e-invoice metadata section.
/// </summary>
public interface IAppConfig : braraVio.Logging.Contracts.Models.Config.IAppConfig
{
    IMetadataSection Metadata { get; set; }
}
