/*
 * Holds the application name and version that FileLogger writes into each line.
 */
using braraVio.Logging.Contracts.Models.DTO;

namespace braraVio.Logging.Models.DTO;

internal class LogContext : ILogContext
{
    public string AppName { get; set; }

    public string AppVersion { get; set; }
}
