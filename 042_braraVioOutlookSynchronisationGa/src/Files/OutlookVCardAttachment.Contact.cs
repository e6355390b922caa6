using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;

namespace braraVio.Outlook.Synchronisation.Gateways.Files
{
    internal sealed partial class OutlookVCardAttachment
    {
        /// <summary>
        /// The contact that the vCard holds, opened from the saved attachment; the queries go to it.
        /// </summary>
        private IOutlookContact _contact;
    }
}
