/*
 * Holds the startup file path as a settable property.
 */
namespace braraVio.Launcher.Contracts.Services.Repair;

public interface IRegistryRepairContext
{
    string StartupFilePath { get; set; }
}
