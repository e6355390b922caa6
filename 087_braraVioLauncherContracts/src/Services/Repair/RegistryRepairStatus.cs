/*
 * Repair outcome states. AlreadyCorrect and Repaired are aliases equal to AlreadyOk and Fixed.
 */
namespace braraVio.Launcher.Contracts.Services.Repair;
public enum RegistryRepairStatus
{
    Skipped,
    AlreadyOk,
    Fixed,
    Failed,
    AlreadyCorrect = AlreadyOk,
    Repaired = Fixed
}
