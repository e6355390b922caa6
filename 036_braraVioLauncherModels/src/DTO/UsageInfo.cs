/*
 * Describes the running application, its process bitness, .NET version and logging state, exposed
 * through IUsageInfo.
 */
using braraVio.Launcher.Contracts.Models.DTO;

namespace braraVio.Launcher.Models.DTO;

internal sealed class UsageInfo : IUsageInfo
    {
    public required string   AppName        { get; set; }
    public required string   ExeName        { get; set; }
    public required string   ProgId         { get; set; }
    public required Version  Version        { get; set; }
    public required bool     Is64BitProcess { get; set; }
    public required Version  DotNetVersion  { get; set; }
    public required bool     LoggingEnabled { get; set; }
    /// <summary>
    /// The only member not marked required, so object initializers may leave it out and it stays
    /// null.
    /// </summary>
    public          string?  LogPath        { get; set; }
}
