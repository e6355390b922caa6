/*
 * Binds the shared search logic to the category name "braravio.message.from"; matching ignores
 * case, and the base class still requires supported types on both the category and the selected
 * element.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Searches;

internal sealed class SearchSenderCommand : BaseSearchCommand, ISearchSenderCommand
{
    public SearchSenderCommand(IInstanceFactory instanceFactory, ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IDispatcherService dispatcherService) : base(instanceFactory, sessionProvider, elementSelectionSource, dispatcherService)
    {
    }

    public override string SearchCategoryName => "braravio.message.from";
}
