using braraVio.Launcher.Contracts.Services.Repair;
using System;

namespace braraVio.Launcher.Services.Repair;

/// <inheritdoc cref="IRegistryRepairContext"/>
internal class RegistryRepairContext : IRegistryRepairContext
{
    /// <inheritdoc/>
    public String StartupFilePath { get; set; }
}
