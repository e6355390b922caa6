/*
 * Command bound to one search category of type Tc. Init sets the filing context, the element
 * selection sources and the category in one call, and each value can also be written on its own
 * through its property.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using System.Collections.Generic;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing
{
    /// <summary>
    /// Tc, Tsc, Tic, Tgi and Ticce pass through unchanged to IFilingContext, so a command must use
    /// the same five type arguments as the context it searches.
    /// </summary>
    public interface ISearchCommand<Tc, Tsc, Tic, Tgi, Ticce>: INotifierOld, ICommand
        where Tc : class
        where Tsc : class
        where Tic : class
        where Tgi : class
        where Ticce : class
    {
        // Fields:-------
        Tc Category { get; set; }
        IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> FilingContext { get; set; }
        IEnumerable<IElementSelectionSource> SelectionSources { get; set; }
        ISessionProvider SessionProvider { get; }

        // Methods:------

        void Init(IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> filingContext, IEnumerable<IElementSelectionSource> selectionSources, Tc category);
    }
}
