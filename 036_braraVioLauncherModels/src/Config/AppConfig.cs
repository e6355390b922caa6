/*
 * Holds the optional logging section as the configuration behind IAppConfig.
 */
using braraVio.Logging.Contracts.Models.Config;

namespace braraVio.Launcher.Models.Config;

internal class AppConfig : IAppConfig
    {
    public ILoggingSection? Logging { get; set; }
    }
