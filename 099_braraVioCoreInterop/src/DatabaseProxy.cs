using System;
using System.Data.Common;
using System.Linq;
using System.Runtime.InteropServices;
using Autofac;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.Interop.Properties;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;

namespace braraVio.Core.Interop
{
    /// <summary>
    /// A proxy class for instances of the '<c>Database</c>' class.
    /// </summary>
    public class DatabaseProxy : ILegacyDatabase
    {
        private static readonly ILog _logger = typeof(DatabaseProxy).Logger();

        private bool _isDisposed;

        /// <summary>
        /// This is true only when the Scope getter created the scope itself. Only then does Dispose
        /// dispose it; a scope passed into the constructor belongs to the caller.
        /// </summary>
        private bool _isOwnScope;

        private ILegacyParser _parser;

        private ILifetimeScope _scope;

        /// <summary>
        /// Gets a value indicating whether the user/process has sufficient rights to read data from the database
        /// </summary>
        public bool CanRead => LegacyDatabaseInstance?.CanRead ?? false;

        /// <summary>
        /// Gets a value indicating whether the user/process has sufficient rights for write access to database
        /// </summary>
        public bool CanWrite => LegacyDatabaseInstance?.CanWrite ?? false;

        /// <summary>
        /// Gets or sets a string that contains information required for database access through the OLE DB data provider.
        /// </summary>
        /// <remarks>
        /// The string consists of the following elements, separated by semicolons. The major elements of a connection string are as follows.
        /// <list type="table">
        ///     <item>
        ///         <term>Provider</term> <description>The talmerix-provider.</description>
        ///     </item><item>
        ///         <term>DataSource</term> <description>The data source of the database.</description>
        ///     </item><item>
        ///         <term>MasterKey</term> <description>The master key of the database.</description>
        ///     </item><item>
        ///         <term>Admin Mode</term> <description>The administrative rights mode of the session.</description>
        ///     </item>
        /// </list>
        /// </remarks>
        public string ConnectionString
        {
            get
            {
                return LegacyDatabaseInstance?.ConnectionString;
            }
            set
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                LegacyDatabaseInstance.ConnectionString = value;
            }
        }

        /// <summary>
        /// Gets a string that contains information required for database access through the OLE DB data provider.
        /// </summary>
        /// <remarks>
        /// The string consists of the following elements, separated by semicolons. The major elements of the connection string are as follows.
        /// <list type="table">
        ///     <item>
        ///         <term>DataSource</term> <description>The data source of the database.</description>
        ///     </item><item>
        ///         <term>MasterKey</term> <description>The master key of the database.</description>
        ///     </item><item>
        ///         <term>Admin Mode</term> <description>The administrative rights mode of the session.</description>
        ///     </item>
        /// </list>
        /// </remarks>
        public string ConnectionStringNoProvider
        {
            get
            {
                // check
                if (string.IsNullOrWhiteSpace(ConnectionString))
                    return null;

                // build result
                var sb = new DbConnectionStringBuilder();
                // Example: Provider=X;Data Source="a.odb" gives Data Source=a.odb. Empty pieces
                // give fewer than two parts and are dropped, and so is any key that contains
                // "provider". A value keeps any '=' it holds.
                foreach (var piece in ConnectionString.Split(';'))
                {
                    // split up into pairs/Value
                    var keyValue = piece.Trim().Split(new[] { '=' }, 2);

                    // add to result
                    if (keyValue.Length == 2 && !keyValue[0].ToLowerInvariant().Contains("provider"))
                        sb.Add(keyValue[0], keyValue[1].TrimStart('"').TrimEnd('"'));
                }

                return sb.ToString();
            }
        }

        /// <summary>
        /// Gets a value indicating the object that corresponds to the user that is currently logged in to the database.
        /// </summary>
        public IUser CurrentUser
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                // A missing Users collection or a missing current user gives null rather than
                // throwing.
                return LegacyDatabaseInstance.Users?.CurrentUser?.ToNetUser();
            }
        }

        /// <summary>
        /// Gets the unique ID of the user object that corresponds to the user that is currently logged in to the database.
        /// </summary>
        public Guid CurrentUserObjectId
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                    throw new InvalidOperationException(Resources.Error_NotOpen);

                // When there is no current user, the all-zero GUID string is parsed, which gives
                // Guid.Empty.
                return Guid.Parse(LegacyDatabaseInstance.Users?.CurrentUser?.Oid ??
                                  "00000000-0000-0000-0000-000000000000");
            }
        }

        /// <summary>
        /// Gets the object that provides access to the Word Processor and related features. This also holds all documents.
        /// </summary>
        public Documents Documents
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                    throw new InvalidOperationException(Resources.Error_NotOpen);

                return LegacyDatabaseInstance.Documents;
            }
        }

        /// <summary>
        /// Gets a value indicating the object that corresponds to the associated database instance.
        /// </summary>
        /// <value>A <see cref="Database" /> instance.</value>
        public Database LegacyDatabaseInstance { get; private set; }

        /// <summary>
        /// Gets a value indicating the date and time when the database was last accessed.
        /// </summary>
        public DateTime LatestAccessTime => LegacyDatabaseInstance?.LatestAccessTime ?? DateTime.MinValue;

        /// <summary>
        /// Gets or sets the minimum length of passwords for application users.
        /// </summary>
        /// <remarks>The value must be an integer number from 0 to 20.</remarks>
        public int MinPasswordLength
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                return LegacyDatabaseInstance.MinPasswordLength;
            }
            set
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                LegacyDatabaseInstance.MinPasswordLength = value;
            }
        }

        /// <summary>
        /// Gets the database ID
        /// </summary>
        public Guid ObjectId
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                // Guid(string) throws FormatException if Oid is not in a GUID format.
                return new Guid(LegacyDatabaseInstance.Oid);
            }
        }

        /// <summary>
        /// Gets the parser object that the database uses.
        /// </summary>
        /// <value>The '<see cref="ILegacyParser" />' instance.</value>
        public Core.Parser.Contracts.IParser Parser
        {
            get
            {
                // The parser is resolved once per instance and kept until Close releases it.
                if (_parser != null)
                    return _parser;

                // The positional parameters must match the constructor order of the type
                // registered for ILegacyParser. This needs an open database, because it reads
                // LegacyDatabaseInstance.Parser.
                _parser = Scope.Resolve<ILegacyParser>(
                    new PositionalParameter(0, LegacyDatabaseInstance.Parser),
                    new PositionalParameter(1, Scope));

                return _parser;
            }
        }

        /// <summary>
        /// Gets the raw relations of the database.
        /// </summary>
        public Relations LegacyRelations
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                return LegacyDatabaseInstance.Relations;
            }
        }

        /// <summary>
        /// Gets the tables for the database.
        /// </summary>
        public Tables LegacyTables
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                return LegacyDatabaseInstance.Tables;
            }
        }

        /// <summary>
        /// Gets the database's title for display in nodes of the hierarchical structure in Enterprise Explorer and Personal Explorer.
        /// </summary>
        /// <remarks>
        /// You can set this property only in the HTML form interface, otherwise it is read-only.
        /// </remarks>
        public string Title
        {
            get
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                return LegacyDatabaseInstance.Title;
            }
            set
            {
                if (LegacyDatabaseInstance == null)
                {
                    throw new InvalidOperationException(Resources.Error_NotOpen);
                }

                LegacyDatabaseInstance.Title = value;
            }
        }

        /// <summary>
        /// Closes the database and all connections to it.
        /// </summary>
        public void Close()
        {
            // release the Parser object
            if (_parser != null)
            {
                // free any native memory cached in this reference
                _parser.Dispose();

                // release COM object reference
                _parser.ReleaseIfComObject();
                // The parser is released before the database is closed, because it was obtained
                // from that database.
                _parser = null;
            }

            // close the Database
            LegacyDatabaseInstance?.Close();

            // release COM object reference, also clears the canary on the instance, if there  are no more active references
            LegacyDatabaseInstance?.ReleaseIfComObject(false);

            // After this, the guarded members throw Error_NotOpen, and calling Close again only
            // clears the path value.
            LegacyDatabaseInstance = null;

            // Clear the ODB path
            ComponentFactory.SetValue(DataServerProxy.OdbFilepathTag, null);
        }

        /// <summary>
        /// Gets an object that corresponds to a custom or extended property of this database.
        /// </summary>
        /// <param name="name">The name of the property to get.</param>
        /// <returns>A <see cref="IDataProperty" /> instance.</returns>
        public IDataProperty GetProperty(string name)
        {
            // A closed database or an unknown property name gives null instead of throwing.
            if (LegacyDatabaseInstance == null || !LegacyDatabaseInstance.Properties.IsItem(name))
                return null;

            return LegacyDatabaseInstance.Properties[name].AsDataProperty(Scope);
        }

        /// <summary>
        /// Clean up any resources being used by this instance
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        internal void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            // This is logged only on the first call, because the guard above returns early on
            // later calls.
            _logger.Debug("Disposing this instance");

            if (disposing)
            {
                // Close runs before the scope is disposed, because the parser it releases was
                // resolved from that scope.
                Close();
                if (_isOwnScope)
                {
                    _scope?.Dispose();
                    _scope = null;
                }
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Gets the globally unique identifier for this instance
        /// </summary>
        public Guid InstanceId { get; } = Guid.NewGuid();

        /// <summary>Initializes a new instance</summary>
        /// <param name="instance">
        /// An instance of the '<c>Database</c>' class
        /// </param>
        public DatabaseProxy(Database instance, ILifetimeScope scope) : this(scope)
        {
            // The database may be null here; the guarded members then throw until a database is
            // set.
            LegacyDatabaseInstance = instance;
        }

        /// <summary>
        /// Initializes a new instance
        /// </summary>
        public DatabaseProxy(ILifetimeScope scope)
        {
            _scope = scope;
        }

        /// <summary>
        /// Gets the currently active IoC scope
        /// </summary>
        private ILifetimeScope Scope
        {
            get
            {
                if (_scope != null)
                    return _scope;

                // A scope is started only when none was injected, and it is marked as owned so
                // that Dispose disposes it.
                _scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
                _isOwnScope = true;

                return _scope;
            }
        }
    }
}
