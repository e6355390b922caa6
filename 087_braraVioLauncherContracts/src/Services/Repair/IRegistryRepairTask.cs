/*
 * One named repair step. Execute reports the step's outcome as a RegistryRepairResult.
 */
namespace braraVio.Launcher.Contracts.Services.Repair;
public interface IRegistryRepairTask
{
    string Name { get; }
    RegistryRepairResult Execute();
}
