/*
 * Marks types that need a separate, parameterless Initialize call after construction.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components
{
    public interface IInitializable
    {
        void Initialize();
    }
}
