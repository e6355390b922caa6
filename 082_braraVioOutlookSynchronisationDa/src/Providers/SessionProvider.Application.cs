using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using DataBaseApplication = braraVio.Interop.Data.Application;

namespace braraVio.Outlook.Synchronisation.DataAccess.Providers
{
    /// <summary>
    /// Takes the CRM client that registers with the add-in: its database is the foreground session,
    /// a new session of it the background session that filing and sync work on.
    /// </summary>
    internal sealed partial class SessionProvider
    {
        public void SetActiveApplication(DataBaseApplication application, IExecutionTimer timer = null)
        {
            timer?.Start();
            _application = application;
            _session = application?.Database;
            _backgroundSession = _session?.NewSession();
            timer?.Stop();
            OnApplicationChanged();
        }

        /// <summary>
        /// A client that drops its registration leaves the add-in without sessions; another client's
        /// drop changes nothing.
        /// </summary>
        public void DropApplication(object application)
        {
            if (application != null && !ReferenceEquals(application, _application))
            {
                return;
            }

            SetActiveApplication(null);
        }
    }
}
