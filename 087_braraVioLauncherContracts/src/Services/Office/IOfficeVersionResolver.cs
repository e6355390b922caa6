/*
 * Exposes one lookup that returns an installed version as a string.
 */
namespace braraVio.Launcher.Contracts.Services.Office;

public interface IOfficeVersionResolver
{
    string GetInstalledOfficeVersion();
}
