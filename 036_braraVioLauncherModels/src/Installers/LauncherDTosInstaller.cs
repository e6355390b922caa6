using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Models.DTO;
using braraVio.Launcher.Models.DTO;

namespace braraVio.Launcher.Models.Installers;

/// <summary>
/// Provides methods to install Data Transfer Object (DTO) services into an IServiceCollection.
/// </summary>
/// <remarks>Both IDiagnosticResult and IUsageInfo are registered as transient services. This ensures that each
/// request or scope receives a new instance of the respective DTO, which is suitable for stateless data transfer
/// operations.</remarks>
public static class LauncherDTosInstaller
    {
    // Registers the DTO services with the transient lifetime to the provided service collection.
    public static IServiceCollection LauncherDTosInstall(this IServiceCollection services)
        => services.AddTransient<IDiagnosticResult, DiagnosticResult>()
                   .AddTransient<IUsageInfo, UsageInfo>();
    }
