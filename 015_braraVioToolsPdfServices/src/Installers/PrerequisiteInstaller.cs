/*
 * Registers the Syncfusion license initializer as a singleton; the license itself is registered
 * only when that instance's method is called.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Services.Prerequisite;
using braraVio.Tools.Pdf.Services.Prerequisite;

namespace braraVio.Tools.Pdf.Services.Installers;

/// <summary>
/// Service installer for prerequisites
/// </summary>
public static class PrerequisiteInstaller
{
	public static IServiceCollection SyncfusionInstall(this IServiceCollection services)
	{
		return services.AddSingleton<ISyncfusionInitializer, SyncfusionInitializer>();
    }
}
