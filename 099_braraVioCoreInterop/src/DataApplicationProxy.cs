using System;
using System.Net;
using System.Runtime.InteropServices;
using System.Security;
using Autofac;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Interop.Extensions;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop
{
    /// <summary>
    /// A proxy class for instances of the '<c>Application</c>' class
    /// </summary>
    public class DataApplicationProxy : ILegacyApplication
    {
        /// <summary>
        /// Stays null until the Instance getter first runs, so every property that checks it throws
        /// until then.
        /// </summary>
        private Application _instance;
        private bool _isDisposed;
        private ILegacyDatabase _legacyDatabase;
        private ILifetimeScope _scope;

        /// <summary>
        /// ID of the object that corresponds to the active entity
        /// </summary>
        public Guid ActiveEntityObjectId
        {
            get
            {
                var activeEntity = ActiveTable;

                if (activeEntity == null)
                    return Guid.Empty;

                // RecordOid must be in a GUID format that Guid.Parse accepts, or this throws
                // FormatException.
                return Guid.Parse(activeEntity.RecordOid);
            }
        }

        /// <summary>
        /// ID of the object that corresponds to the active record in the active table
        /// </summary>
        public Guid ActiveTableRecordObjectId
        {
            get
            {
                var activeTable = ActiveTable;

                if (activeTable == null)
                    return Guid.Empty;

                return activeTable.ObjectId();
            }
        }

        /// <summary>
        /// Gets the currently active table
        /// </summary>
        public Table ActiveTable
        {
            get
            {
                if (_instance == null)
                {
                    throw new InvalidOperationException("This instance is not connected to a Database");
                }

                return _instance.ActiveTable;
            }
        }

        /// <summary>
        /// ID of the object currently holding the 'active table'
        /// </summary>
        public Guid ActiveTableObjectId
        {
            get
            {
                var activeTable = ActiveTable;

                if (activeTable == null)
                    return Guid.Empty;

                return activeTable.ObjectId();
            }
        }

        /// <summary>
        /// Gets the currently active tablelayout
        /// </summary>
        public TableLayout ActiveTableLayout
        {
            get
            {
                if (_instance == null)
                {
                    throw new InvalidOperationException("This instance is not connected to a Database");
                }

                return _instance.ActiveTableLayout;
            }
        }

        /// <summary>
        /// ID of the object currently holding the 'active tablelayout'
        /// </summary>
        public Guid ActiveTableLayoutObjectId
        {
            get
            {
                var tableLayout = ActiveTableLayout;

                if (tableLayout == null)
                    return Guid.Empty;

                return tableLayout.ObjectId();
            }
        }

        /// <summary>
        /// Gets the currently active workspace
        /// </summary>
        public Workspace ActiveWorkspace
        {
            get
            {
                if (_instance == null)
                    throw new InvalidOperationException("This instance is not connected to a Database");

                // A null Workspaces collection gives null here, and ActiveWorkspaceObjectId turns
                // that into Guid.Empty.
                return _instance.Workspaces?.ActiveWorkspace;
            }
        }

        /// <summary>
        /// ID of the object currently holding the 'active workspace'
        /// </summary>
        public Guid ActiveWorkspaceObjectId
        {
            get
            {
                var workspaces = ActiveWorkspace;

                if (workspaces == null)
                    return Guid.Empty;

                return workspaces.ObjectId();
            }
        }

        /// <summary>
        /// Whether this instance is actually connected to a database
        /// </summary>
        public bool HasDatabaseInstance { get; private set; }

        /// <summary>
        /// Gets, or creates the <see cref="Application" /> instance
        /// </summary>
        /// <value>An <see cref="Application" /> instance</value>
        public Application Instance
        {
            // Create, if not exists and return...
            get { return _instance ?? (_instance = new ApplicationClass()); }
        }

        /// <summary>
        /// Gets the LayoutVersion
        /// </summary>
        public int LayoutVersion => -1;

        /// <summary>
        /// Gets, or creates the instance that corresponds to the '<see cref="Database" />' class
        /// </summary>
        public ILegacyDatabase LegacyDatabase => _legacyDatabase ?? (_legacyDatabase = Instance == null
                                                     ? null
                                                     : Scope.Resolve<ILegacyDatabase>(
                                                         new TypedParameter(typeof(Database), Instance.Database),
                                                         new TypedParameter(typeof(ILifetimeScope), Scope)));

        /// <summary>
        /// Gets the object that corresponds to the '<c>WorkspaceGroups</c>' class
        /// </summary>
        /// <value>'<c>WorkspaceGroups</c>' object</value>
        public WorkspaceGroups WorkspaceGroups
        {
            get
            {
                if (_instance == null)
                    throw new InvalidOperationException("This instance is not connected to a Database");

                return _instance.WorkspaceGroups;
            }
        }

        /// <summary>
        /// Gets the object that corresponds to the '<c>Workspaces</c>' class
        /// </summary>
        /// <value>'<c>Workspaces</c>' object</value>
        public Workspaces Workspaces
        {
            get
            {
                if (_instance == null)
                    throw new InvalidOperationException("This instance is not connected to a Database");

                return _instance.Workspaces;
            }
        }

        /// <summary>
        /// Disposes the the underlying resource
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the the underlying resource
        /// </summary>
        public void Dispose(bool disposing)
        {
            // This guard turns repeated Dispose calls into no-ops.
            if (_isDisposed)
                return;

            if (disposing)
            {
                // Quit runs before the COM reference is released, because the object cannot be
                // used after release.
                _instance?.Quit();

                // release any COM objects
                if (_instance != null && Marshal.IsComObject(_instance))
                    Marshal.ReleaseComObject(_instance);

                // Once this is cleared, a later read of Instance creates a new application object.
                _instance = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Opens the specified database file using given credentials and rights
        /// </summary>
        /// <param name="fileName">Path to the database file</param>
        /// <param name="userName">Username required for login</param>
        /// <param name="password">Password required for login</param>
        /// <param name="rights">Administrative rights requested for this session</param>
        public void OpenDatabase(string fileName, string userName, SecureString password, OrgDbAdminRightsEnum rights)
        {
            // NetworkCredential turns the SecureString into a plain managed string for the engine
            // call.
            Instance.OpenDatabase(fileName, userName, new NetworkCredential("", password).Password, rights);
            // This is set only after OpenDatabase returns, so if the open throws, the flag keeps
            // its old value.
            HasDatabaseInstance = true;
        }

        /// <summary>
        /// Uses an already established database connection to connect to a database
        /// </summary>
        /// <param name="database">An already established database connection instance</param>
        public void UseDatabase(ILegacyDatabase database)
        {
            Instance.UseDatabase(database.LegacyDatabaseInstance);
            // This is set only after UseDatabase returns without throwing.
            HasDatabaseInstance = true;
        }

        /// <summary>
        /// The child scope is started on first use and then kept for as long as this instance
        /// lives.
        /// </summary>
        private ILifetimeScope Scope => _scope ?? (_scope = Common.ComponentModel.ComponentFactory.CurrentScope.BeginLifetimeScope());
    }
}
