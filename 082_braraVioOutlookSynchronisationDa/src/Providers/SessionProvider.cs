/*
 * Holds the braraVio application object and two database sessions, a foreground one and a
 * background one, and raises ApplicationChanged and TableChanged to subscribers. It is registered
 * as a singleton, so all consumers see the same sessions and events. CheckConnection probes only
 * the background session.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Common.Interop;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using DataBaseApplication = braraVio.Interop.Data.Application;
using Database = braraVio.Interop.DbServer.Database;

namespace braraVio.Outlook.Synchronisation.DataAccess.Providers
{
    internal sealed partial class SessionProvider : ISessionProvider
    {
        #region Fields

        private DataBaseApplication _application;

        /// <summary>
        /// Kept apart from _session; only this background session is used to test the connection.
        /// </summary>
        private Database _backgroundSession;
        private Database _session;

        private readonly IInstanceFactory _factory;

        #endregion Fields

        #region Events

        public event EventHandler ApplicationChanged;
        public event EventHandler TableChanged;

        #endregion Events

        public SessionProvider(IInstanceFactory factory)
        {
            _factory = factory;
        }

        #region Properties

        /// <summary>
        /// Fixed at false for this provider.
        /// </summary>
        public bool IsDatabaseOnly => false;

        public DataBaseApplication Application => _application;

        public Database Session => _session;

        public Database BackgroundSession => _backgroundSession;

        #endregion Properties

        #region Methods

        /// <summary>
        /// The session counts as alive if fetching its Users collection does not throw; a null
        /// session or any exception returns false. The fetched collection is handed to
        /// ReleaseIfComObject right away, since it is needed only for the probe.
        /// </summary>
        public bool CheckConnection()
        {
            try
            {
                if (BackgroundSession == null)
                {
                    return false;
                }

                BackgroundSession.Users.ReleaseIfComObject();

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// A layout change of the active table is reported to subscribers as a table change.
        /// </summary>
        private void OnActiveTableLayoutChanged()
        {
            OnTableChanged();
        }

        private void OnApplicationChanged()
        {
            // The null-conditional call means raising with no subscribers does nothing.
            ApplicationChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnTableChanged()
        {
            TableChanged?.Invoke(this, EventArgs.Empty);
        }

        #endregion Methods
    }
}
