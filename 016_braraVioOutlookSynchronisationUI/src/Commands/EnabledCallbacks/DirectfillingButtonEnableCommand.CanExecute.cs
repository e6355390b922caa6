/*
 * Enables the direct-filing button only when the filing context is connected and the first
 * fileable item in the current selection has one of four data types.
 */
using System.ComponentModel.Composition;
using System.Linq;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks
{
    [Export(typeof(IDirectfillingButtonEnableCommand))]
    partial class DirectfillingButtonEnableCommand : BaseEnableCommand, IDirectfillingButtonEnableCommand
    {
        public override bool CanExecute(object parameter)
        {
            // Reading Value creates the lazy context on first use; when it is disconnected, the
            // selection is never examined.
            if (LazyFilingContext.Value.IsConnected == false) {
                return false;
            }

            var fileables = SelectionSource.SelectedElements.OfType<IFileable>();

            // Only the first fileable element decides the result, and non-fileable selected
            // elements are skipped by OfType.
            var fileable = fileables.FirstOrDefault();
            if (fileable == null) { return false; }

            switch (fileable.DataType) {
                // The goto case chain makes Message, Attachment, Appointment and Contact all reach
                // return true, while any other or null DataType falls to default.
                case("braraVio.Message"): goto case ("braraVio.Attachment");
                case("braraVio.Attachment"): goto case ("braraVio.Appointment");
                case("braraVio.Appointment"): goto case ("braraVio.Contact");
                case("braraVio.Contact"): return true;
                default: return false;
            }
			
        }
    }
}
