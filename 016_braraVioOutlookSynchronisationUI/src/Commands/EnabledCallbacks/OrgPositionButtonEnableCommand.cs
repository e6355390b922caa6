/*
 * Command that narrows the base enable rule to appointments and contacts only, with Execute left
 * as the base no-op. Messages and attachments, which the base class would enable, are disabled
 * here. The command is also disabled while the filing context is disconnected.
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
    internal class OrgPositionButtonEnableCommand : BaseEnableCommand, IOrgPositionButtonEnableCommand {

        public OrgPositionButtonEnableCommand( IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext,
                ISessionProvider sessionProvider, IElementSelectionSource elementSelectionSource, IInstanceFactory factory) : base(filingContext, sessionProvider, elementSelectionSource, factory) {
        }

        /// <summary>
        /// Runs the same connection check and first-IFileable lookup as the base, then accepts only
        /// two types. For example, a first selected message gives false, while a first selected
        /// appointment gives true.
        /// </summary>
        public override bool CanExecute(object parameter) {
            bool result;

            if (!LazyFilingContext.Value.IsConnected) {
                return false;
            }

            var selectedFileables = this.SelectionSource.SelectedElements.OfType<IFileable>();

            var fileable = selectedFileables.FirstOrDefault();
            // Nothing fileable selected means disabled.
            if (fileable == null)
                return false;

            // Unlisted types, including any with different casing, reach default and return false.
            switch (fileable.DataType) {
                case "braraVio.Appointment":
                case "braraVio.Contact":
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
