/*
 * Command that widens the base enable rule to appointments, appointment confirmations, messages
 * and attachments, with Execute left as the base no-op. It matches
 * DirectFillingButtonEnableCommand except that contacts are excluded. The command is disabled
 * whenever the filing context is disconnected.
 */
using System.Linq;
using System.Windows;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks {
    internal class ToggleDirectModeButtonEnableCommand : BaseEnableCommand, IToggleDirectModeButtonEnableCommand {

        public ToggleDirectModeButtonEnableCommand(IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
                ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IInstanceFactory factory) : base(filingContext, sessionProvider, elementSelectionSource, factory) {
        }
        /// <summary>
        /// Runs the connection check first, then uses the first IFileable in selection order. For
        /// example, a first selected appointment confirmation gives true, while a first selected
        /// contact gives false.
        /// </summary>
        public override bool CanExecute(object parameter) {
            bool result;

            if (!LazyFilingContext.Value.IsConnected) {
                return false;
            }

            var selectedFileables = this.SelectionSource.SelectedElements.OfType<IFileable>();

            var fileable = selectedFileables.FirstOrDefault();
            // An empty selection, or one with no IFileable, disables the command before any type
            // is compared.
            if (fileable == null)
                return false;

            // Matching is exact string equality on DataType, and anything not listed returns
            // false.
            switch (fileable.DataType) {
                case "braraVio.Appointment":
                case "braraVio.AppointmentConfirmation":
                case "braraVio.Message":
                case "braraVio.Attachment":
                    result = true;
                    break;

                default:

                    result = false;
                    break;
            }

            return result;
        }
    }
}
