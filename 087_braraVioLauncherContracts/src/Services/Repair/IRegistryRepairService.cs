/*
 * Runs all repairs for a startup file path and returns their results as a read-only list.
 */
namespace braraVio.Launcher.Contracts.Services.Repair;

using System.Collections.Generic;

public interface IRegistryRepairService
{
    IReadOnlyList<RegistryRepairResult> RunAll(string startupFilePath);
}
