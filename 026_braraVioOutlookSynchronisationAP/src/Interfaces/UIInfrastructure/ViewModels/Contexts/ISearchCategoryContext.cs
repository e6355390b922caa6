/*
 * View-model for one search category button. Init sets the category, the filing context and the
 * selection sources, and SearchCommand is an ISearchCommand whose own Init takes the same three
 * values.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using System.Collections.Generic;
using System.Net.Mail;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    /// <summary>
    /// Uses the same five type arguments as IFilingContext and ISearchCommand, so all three must
    /// agree.
    /// </summary>
    public interface ISearchCategoryContext<Tc, Tsc, Tic, Tgi, Ticce>
        where Tc : class
        where Tsc : class
        where Tic : class
        where Tgi : class
        where Ticce : class
    {   
        Tc Category { get; set; }
        IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> FilingContext { get; set; }
        ISearchCommand<Tc, Tsc, Tic, Tgi, Ticce> SearchCommand { get; set; }

        void Init(Tc category, IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> filingContext, IEnumerable<IElementSelectionSource> selectionSources);
        string Text { get; }
        // The image path:
        string Image { get; }
        // Unique Identifier of this search category's button - (LocalName without Prefixes):
        string Name { get; }
    }
}
