using System;
using System.Configuration;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Authentication;
using System.Threading;
using Autofac;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Configuration;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Interop.Contracts.ComponentModel;
using braraVio.Core.Interop.Diagnostics;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.Interop.Properties;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop
{
    /// <summary>
    /// A proxy class for instances of the '<c>Server</c>' class.
    /// </summary>
    public sealed class DataServerProxy : ILegacyDataServer
    {
        /// <summary>
        /// Identifies the tag that holds the Odb filepath
        /// </summary>
        public static string OdbFilepathTag = "OdbFilepathTag";

        private static readonly ILog _logger = typeof(DataServerProxy).Logger();

        private bool _isDisposed;
        private bool _isOwnScope;

        private ILifetimeScope _scope;

        private string _username;

        /// <summary>
        /// When this is null, the OdbFilepath getter reads it from the component factory. Login and
        /// Open read this field directly, so they do not use that fallback.
        /// </summary>
        private string _odbFilepath;
        private ILegacyDatabase _legacyDatabase;

        /// <summary>
        /// ID of the currently logged in user
        /// </summary>
        public Guid CurrentUserObjectId
        {
            get
            {
                if (_legacyDatabase == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                return _legacyDatabase.CurrentUserObjectId;
            }
        }

        /// <summary>
        /// Gets the active database connection
        /// </summary>
        public ILegacyDatabase LegacyDatabase
        {
            get
            {
                if (_legacyDatabase != null)
                {
                    return _legacyDatabase;
                }

                throw new InvalidOperationException(@"The legacy database is not open. Use 'Open' or 'Login' first!");
            }

            set { _legacyDatabase = value; }
        }

        /// <summary>
        /// Gets the 'talmerix' legacy database filepath (.odb)
        /// </summary>
        public string OdbFilepath
        {
            // The value from the factory is cached on the first read; assigning null makes the
            // next read look it up again.
            get { return _odbFilepath ?? (_odbFilepath = ComponentFactory.GetValue<string>(OdbFilepathTag)); }
            set { _odbFilepath = value; }
        }

        /// <summary>Initializes a new instance of the <see cref="DataServerProxy" /> class</summary>
        /// <param name="scope">The scope.</param>
        /// <param name="odbPath">The ODB path.</param>
        public DataServerProxy(ILifetimeScope scope, string odbPath) : this(scope)
        {
            _odbFilepath = odbPath;
        }

        /// <summary>
        /// Gets the currently active server instance
        /// </summary>
        public Server ServerInstance
        {
            get
            {
                try
                {
                    // The server is held in a per-thread named slot keyed by InstanceId, so other
                    // threads see null. Any failure also gives null.
                    return (Server)Thread.GetData(ServerSlot);
                }
                catch
                {
                    return null;
                }
            }
            private set
            {
                try
                {
                    // Failures when storing the server are ignored, so ServerInstance may still
                    // read null afterwards.
                    Thread.SetData(ServerSlot, value);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Gets the username
        /// </summary>
        public string Username
        {
            // The username is read once from the UsernameTag factory value, and only while nothing
            // has been set.
            get { return _username ?? (_username = ComponentFactory.GetValue<string>("UsernameTag")); }
            set { _username = value; }
        }

        /// <summary>
        /// Gets the globally unique identifier for this instance
        /// </summary>
        public Guid InstanceId { get; } = Guid.NewGuid();

        /// <summary>
        /// Closes the active database session
        /// </summary>
        public void Close()
        {
            if (_legacyDatabase == null)
                return; // Nothing to do

            _legacyDatabase.Close();
            // Dispose follows Close, so the proxy's scope handling runs after the session has
            // ended.
            _legacyDatabase.Dispose();
            _legacyDatabase = null;
        }

        /// <summary>
        /// Log in to database using given credentials. The database is automatically opened using the <c>OdbFilepath</c>
        /// property
        /// </summary>
        /// <param name="username">Username required for login</param>
        /// <param name="password">Password required for login</param>
        public void Login(string username, SecureString password)
        {
            // This checks the field, so a path that is only available through the factory tag
            // counts as unset.
            if (string.IsNullOrEmpty(_odbFilepath))
                throw new InvalidOperationException(Resources.Error_DatabasePathNotSet);

            Username = username;

            Open(_odbFilepath, username, password);
        }

        /// <summary>
        /// Opens a database using the <c>OdbFilepath</c> property
        /// </summary>
        /// <param name="username">Username required for login</param>
        /// <param name="password">Password required for login</param>
        /// <param name="options">Additional configurations for opening the database.</param>
        public ILegacyDatabase Open(string username, SecureString password,
                                    OrgDbOpenMode options = OrgDbOpenMode.ORG_OPEN_NORMAL)
        {
            if (string.IsNullOrEmpty(_odbFilepath))
            {
                throw new FileNotFoundException(@"ODB file path is empty");
            }

            return Open(_odbFilepath, username, password, options);
        }

        /// <summary>
        /// Opens a database file using given credentials
        /// </summary>
        /// <param name="fileName">Path to the database</param>
        /// <param name="username">Username required for login</param>
        /// <param name="password">Password required for login</param>
        /// <param name="options">Additional configurations for opening the database.</param>
        /// <returns>A database connection;</returns>
        /// <exception cref="FileNotFoundException">File specified by <c>fileName</c> not found</exception>
        /// <exception cref="InvalidCredentialException">Invalid username or password</exception>
        /// <exception cref="SessionLimitReachedException">Insufficient rights or invalid vendor license</exception>
        public ILegacyDatabase Open(string fileName, string username, SecureString password,
                                    OrgDbOpenMode options = OrgDbOpenMode.ORG_OPEN_NORMAL)
        {
            try
            {
                // convert options to database friendly value
                OrgDbOpenEnum openOptions = 0;
                // Each requested flag adds its engine value. ORG_OPEN_NORMAL matches none of these
                // tests, so the default passes 0.
                if ((options & OrgDbOpenMode.ORG_OPEN_READONLY) == OrgDbOpenMode.ORG_OPEN_READONLY)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_READONLY;
                if ((options & OrgDbOpenMode.ORG_OPEN_NOMSG) == OrgDbOpenMode.ORG_OPEN_NOMSG)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_NOMSG;
                if ((options & OrgDbOpenMode.ORG_OPEN_AFRESH) == OrgDbOpenMode.ORG_OPEN_AFRESH)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_AFRESH;
                if ((options & OrgDbOpenMode.ORG_OPEN_EXCLUSIVE) == OrgDbOpenMode.ORG_OPEN_EXCLUSIVE)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_EXCLUSIVE;
                if ((options & OrgDbOpenMode.ORG_OPEN_QUEUERETRY) == OrgDbOpenMode.ORG_OPEN_QUEUERETRY)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_QUEUERETRY;
                if ((options & OrgDbOpenMode.ORG_OPEN_RENEW) == OrgDbOpenMode.ORG_OPEN_RENEW)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_RENEW;
                if ((options & OrgDbOpenMode.ORG_OPEN_NORIGHTS) == OrgDbOpenMode.ORG_OPEN_NORIGHTS)
                    openOptions += (int)OrgDbOpenEnum.ORG_OPEN_NORIGHTS;

                // Any earlier session is closed and released first, so each proxy holds at most
                // one open database.
                if (_legacyDatabase != null)
                {
                    _legacyDatabase.Close();
                    _legacyDatabase.ReleaseIfComObject(false);
                    _legacyDatabase = null;
                }

                // The previous server is released before a new one is created for this thread's
                // slot.
                if (ServerInstance != null)
                {
                    ServerInstance.ReleaseIfComObject(false);
                    ServerInstance = null;
                }

                ServerInstance = new ServerClass();

                // open the database...
                var dbInstance = ServerInstance.Open(fileName, username, new NetworkCredential(username, password).Password, openOptions);

                // create new LegacyDatabase instance
                LegacyDatabase = new DatabaseProxy(dbInstance, Scope);

                // The getter returns the proxy that was just assigned.
                return LegacyDatabase;
            }
            catch (COMException e)
            {
                _logger.Warn($"FAILED opening the database with the given credentials");
                // Engine HRESULTs are mapped to typed exceptions so that callers can tell a bad
                // path, bad credentials, licensing problems and a missing installation apart.
                switch (e.HResult)
                {
                    case -2147217392: // It looks like the file name is corrupt: filePath
                        throw new FileNotFoundException();
                    case -2147221164:
                        _logger.Error(e, "The required COM components are not installed");
                        throw new ConfigurationErrorsException("The required COM components are not installed");
                    case -2147217381: // The database is opened exclusively by another user. You cannot update the database.
                        throw new InvalidOperationException();
                    case -2147217362: // You have insufficient rights in order to open the database.
                    case -2147217183: // Invalid vendor license specified.
                        // Both insufficient rights and an invalid vendor license are reported as
                        // SessionLimitReachedException.
                        throw new SessionLimitReachedException();
                    case -2147217360: // The username you have specified is invalid.
                    case -2147217359: // The password you have specified is invalid.
                    case -2147217358: // The username or password you have specified is invalid.
                    case -2147217356: // The password is too weak.
                        throw new InvalidCredentialException();
                    case -2147217355: // The maximum number of concurrent sessions as been reached.
                    case -2147217352: // You don't have purchased enough session licenses to access this database. Please contact your Talmerix partner to get information about how to purchase sufficient licenses.
                        throw new LicenseLimitReachedException();
                    case -2147217351: // The database cannot be accessed, because the TALMERIX license of your organization has expired.
                        throw new LicenseExpiredException();
                    case -2147217361: // The database has been opened in read-only mode.  Changes are not recorded.
                    case -2147217357: // An unexpected error was encountered while processing your request. Please try again after reopening the database.
                    case -2147217354: // The database could not be opened. It may be corrupted.
                    case -2147217353: // The password is too short.
                    default:
                        // Codes that are listed here or not listed at all are rethrown unchanged,
                        // keeping the original COMException and stack.
                        throw;
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, $"FAILED opening the database with the given credentials");
                // The exception is logged and rethrown, so callers still receive the original
                // exception.
                throw;
            }
        }

        /// <summary>
        /// Opens the database using the configuration in <c>core.interop</c> section
        /// </summary>
        public ILegacyDatabase OpenFromConfiguration()
        {
            try
            {
                if (_legacyDatabase != null)
                {
                    _legacyDatabase.Close();
                    _legacyDatabase.ReleaseIfComObject(false);
                    _legacyDatabase = null;
                }

                // This throws before any server is created when the core.interop section is
                // missing.
                if (CoreInteropConfigurationSection.GetSection() == null)
                    throw new ConfigurationErrorsException(
                        @"No valid 'core.interop' section found in configuration file");

                if (ServerInstance == null)
                    ServerInstance = new ServerClass();

                // The LegacyDatabase getter throws InvalidOperationException when no database has
                // been assigned.
                return LegacyDatabase;
            }
            catch (Exception e)
            {
                _logger.Error(e, $"FAILED opening the database with configured credentials");
                throw;
            }
        }

        /// <summary>
        /// Clean up any resources being used by this instance
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        internal void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            _logger.Debug("Disposing this instance");

            if (disposing)
            {
                // The database proxy disposes itself, which closes it and releases its COM
                // reference.
                _legacyDatabase?.Dispose();
                _legacyDatabase = null;

                ServerInstance?.ReleaseIfComObject(false);
                ServerInstance = null;

                // An injected scope is left alone, because its owner disposes it.
                if (_isOwnScope)
                {
                    _scope?.Dispose();
                    _scope = null;
                }
            }

            _isDisposed = true;

            // clear anything specific to dotnet.data
            if (AppDomain.CurrentDomain.GetData(typeof(ILegacyDataServer).FullName) is IDisposable disposableAppDomain)
                disposableAppDomain.Dispose();
            AppDomain.CurrentDomain.SetData(typeof(ILegacyDataServer).FullName, null);
        }

        /// <summary>Initializes a new instance of the <see cref="DataServerProxy" /> class</summary>
        internal DataServerProxy(ILifetimeScope scope)
        {
            _scope = scope;
        }

        /// <summary>Finalizes an instance of the <see cref="DataServerProxy" /> class.</summary>
        ~DataServerProxy()
        {
            // The same cleanup as Dispose(true), skipped once disposed. It runs on the finalizer
            // thread, so ServerInstance reads that thread's slot.
            if (_isDisposed) return;

            _legacyDatabase?.Dispose();
            _legacyDatabase = null;

            ServerInstance?.ReleaseIfComObject(false);
            ServerInstance = null;

            if (!_isOwnScope)
                return;

            _scope?.Dispose();
            _scope = null;
        }

        private ILifetimeScope Scope
        {
            get
            {
                if (_scope != null)
                    return _scope;

                _scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
                _isOwnScope = true;

                return _scope;
            }
        }

        /// <summary>
        /// The slot name comes from InstanceId, so each proxy has its own per-thread slot.
        /// </summary>
        private LocalDataStoreSlot ServerSlot =>
            Thread.GetNamedDataSlot(InstanceId.ToStringWithoutBraces().ToUpperInvariant());
    }
}
