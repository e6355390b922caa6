/*
 * A command that also requires Initialize() and names, through SearchCategoryName, the search
 * category it belongs to.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches
{
    public interface IBaseSearchCommand : ICommand, IInitializable
    {
        // Fields:
        string SearchCategoryName { get; }
    }
}
