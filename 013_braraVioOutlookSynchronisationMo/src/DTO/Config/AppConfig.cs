/*
 * Holds the logging section, passed in at construction, as the application's configuration.
 */
using braraVio.Logging.Contracts.Models.Config;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Config;

internal class AppConfig(ILoggingSection loggingSection) : IAppConfig
{
	public ILoggingSection Logging {
		get; set;
	} = loggingSection;
}
