/*
 * Registers the application configuration type with a dependency-injection service collection.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Outlook.Synchronisation.Models.DTO.Config;

namespace braraVio.Outlook.Synchronisation.Models.Installers;

public static class ConfigsInstaller
{
	/// <summary>
	/// Transient, so each resolve builds a new AppConfig, and the container must also be able to
	/// supply an ILoggingSection.
	/// </summary>
	public static IServiceCollection AppConfigsInstall( this IServiceCollection collection ) =>
		collection
			.AddTransient<IAppConfig, AppConfig>();
}
