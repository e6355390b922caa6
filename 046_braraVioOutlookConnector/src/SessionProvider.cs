using System;
using System.ComponentModel.Composition;
using System.Reflection;
using System.Runtime.InteropServices;
using log4net;
using braraVio.ePost.Contracts;
using AIS = braraVio.Interop.Data;
using AId = braraVio.Interop.DbServer;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Holds the database session and the background session; nothing shown here assigns them, so
    /// they stay null unless set elsewhere.
    /// </summary>
    [Export(typeof(ISessionProvider))]
    [Export(typeof(SessionProvider))]
    public sealed class SessionProvider : ISessionProvider
    {
        private AIS.Application _application;
        private AId.Database _backgroundSession;
        private AId.Database _session;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public bool IsDatabaseOnly => false;

        public AIS.Application Application => _application;

        public AId.Database BackgroundSession => _backgroundSession;

        /// <summary>
        /// Probes the background session by reading Users; any COM failure means the connection is
        /// treated as lost.
        /// </summary>
        internal bool CheckConnection()
        {
            try
            {
                if (BackgroundSession == null) return false;

                // The Users object is released at once, because the read serves only as a liveness
                // test.
                Marshal.ReleaseComObject(BackgroundSession.Users);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        public AId.Database Session => _session;

        #region Active table layout

        private void OnActiveTableLayoutChanged()
        {
            OnTableChanged();
        }

        #endregion

        #region Event handling

        public event EventHandler ApplicationChanged;
        public event EventHandler TableChanged;

        #endregion

        #region Event handlers

        private void OnApplicationChanged()
        {
            EventHandler handler = ApplicationChanged;
            handler?.Invoke(this, EventArgs.Empty);
        }

        private void OnTableChanged()
        {
            EventHandler handler = TableChanged;
            handler?.Invoke(this, EventArgs.Empty);
        }

        #endregion
    }
}
