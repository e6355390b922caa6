/*
 * Empty IBaseSearchCommand subtype that gives the sender search its own type.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches
{
    public interface ISearchSenderCommand : IBaseSearchCommand
    {
    }
}
