/*
 * Binds the shared search logic to the category name "braravio.message.from-to"; connection,
 * selection and type checks all come from the base class. Because the base compares names ignoring
 * case, a category with any casing of this name matches.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Searches;

internal sealed class SearchBothCommand : BaseSearchCommand, ISearchBothCommand
{
    public SearchBothCommand(IInstanceFactory instanceFactory, ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IDispatcherService dispatcherService) : base(instanceFactory, sessionProvider, elementSelectionSource, dispatcherService)
    {
    }

    /// <summary>
    /// Returns a fresh constant on every read, and the base reads it on each CanExecute and
    /// Execute.
    /// </summary>
    public override string SearchCategoryName => "braravio.message.from-to";
}
