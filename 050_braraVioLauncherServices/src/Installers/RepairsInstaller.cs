/*
 * Registers the Office registry repair services on an IServiceCollection and returns it for
 * chaining. The version resolver and the repair context are singletons, so every task sees the
 * same resolver cache and the same context instance. The repair service and each task are
 * transient. All five tasks are registered under IRegistryRepairTask, so resolving
 * IEnumerable<IRegistryRepairTask> yields them in the order listed here.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Launcher.Contracts.Services.Office;
using braraVio.Launcher.Contracts.Services.Repair;
using braraVio.Launcher.Services.Office;
using braraVio.Launcher.Services.Repair;
using braraVio.Launcher.Services.Repair.Tasks;

namespace braraVio.Launcher.Services.Installers;

public static class RepairsInstaller
{
   extension(IServiceCollection services)
   {
      public IServiceCollection RepairsInstall() =>
         services
            .AddSingleton<IOfficeVersionResolver, OfficeVersionResolver>()
            .AddSingleton<IRegistryRepairContext, RegistryRepairContext>()
            .AddTransient<IRegistryRepairService, RegistryRepairService>()
            .AddTransient<IRegistryRepairTask, WordAccessVbomRepairTask>()
            .AddTransient<IRegistryRepairTask, ExcelAccessVbomRepairTask>()
            .AddTransient<IRegistryRepairTask, OfficeDisableAllActiveXRepairTask>()
            .AddTransient<IRegistryRepairTask, WordTrustedLocationForOdbRepairTask>()
            .AddTransient<IRegistryRepairTask, ExcelTrustedLocationForOdbRepairTask>();
   }
}
