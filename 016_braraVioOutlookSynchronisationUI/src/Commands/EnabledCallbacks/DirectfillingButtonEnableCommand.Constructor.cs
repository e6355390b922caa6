using System.ComponentModel.Composition;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks
{
    partial class DirectfillingButtonEnableCommand
    {
        /// <summary>
        /// The parts the enabled callbacks need, handed in by the MEF container that exports this command.
        /// </summary>
        [ImportingConstructor]
        public DirectfillingButtonEnableCommand(IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
                ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IInstanceFactory factory) : base(filingContext, sessionProvider, elementSelectionSource, factory)
        {
        }
    }
}
