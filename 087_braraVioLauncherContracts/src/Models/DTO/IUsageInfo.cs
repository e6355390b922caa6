/*
 * Describes the running application: its names and ProgId, its version, the process bitness, the
 * .NET version, whether logging is on and where logs are written.
 */
using System;

namespace braraVio.Launcher.Contracts.Models.DTO;

public interface IUsageInfo
{
    string AppName { get; set; }
    string ExeName { get; set; }
    string ProgId { get; set; }
    Version Version { get; set; }
    bool Is64BitProcess { get; set; }
    Version DotNetVersion { get; set; }
    bool LoggingEnabled { get; set; }
    string LogPath { get; set; }
}
