/*
 * Logging section whose File starts with the enabled temp-folder defaults.
 */
using braraVio.Logging.Contracts.Models.Config;

namespace braraVio.Logging.Models.Config;

internal class LoggingSection : ILoggingSection
{
    public ILogFileOptions File { get; set; } = new LogFileOptions();
}
