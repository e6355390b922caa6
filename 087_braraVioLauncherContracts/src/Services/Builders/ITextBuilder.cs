/*
 * Produces the usage text as a single string.
 */
namespace braraVio.Launcher.Contracts.Services.Builders;
public interface ITextBuilder
{
    string ShowUsage();
}
