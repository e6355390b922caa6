/*
 * Outcome record for a repair. Name, Status and Message must be set at creation, values cannot
 * change after initialization, and ExceptionMessage may stay null.
 */
namespace braraVio.Launcher.Contracts.Services.Repair;
public class RegistryRepairResult
{
    public required string Name { get; init; }
    public required RegistryRepairStatus Status { get; init; }
    public required string Message { get; init; }
    public string? ExceptionMessage { get; init; }

}
