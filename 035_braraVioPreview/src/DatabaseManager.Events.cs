using braraVio.Preview.Common.Logging;

namespace braraVio.Preview
{
    public sealed partial class DatabaseManager
    {
        /// <summary>
        /// Follows the CRM client: its commands (quit) and the change of the active table layout.
        /// </summary>
        private void EnableEvents()
        {
            _application.add_Command(OnOrgApplicationCommand);
            _application.add_ActiveTableLayoutChanged(OnActiveTableLayoutChanged);
            _log.InfoIfEnabled(() => "Events of the CRM client enabled");
        }

        private void DisableEvents()
        {
            _application.remove_Command(OnOrgApplicationCommand);
            _application.remove_ActiveTableLayoutChanged(OnActiveTableLayoutChanged);
            _log.InfoIfEnabled(() => "Events of the CRM client disabled");
        }
    }
}
