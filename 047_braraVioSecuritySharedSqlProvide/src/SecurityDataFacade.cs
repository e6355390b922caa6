using System;
using System.Collections.Generic;
using System.Linq;
using System.Security;
using System.Threading.Tasks;
using Autofac;
using Microsoft.EntityFrameworkCore;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;
using IPermission = braraVio.Data.Contracts.IPermission;
using braraVio.Security.Data;
using braraVio.Security.Shared.SqlProvider.Behaviors;

namespace braraVio.Security.Shared.SqlProvider
{
    /// <summary>
    /// Implementation of the SecurityDataFacade to directly access a physical
    /// MS SQL 2008 and above database's security model.
    /// </summary>
    public class SecurityDataFacade : ISecurityDataFacade
    {
        #region Public constants...

        /// <summary>
        /// These are the names of the settings properties stored in the properties table.
        /// InstanceIdTag is read by InstanceId and must hold a value that parses as a Guid.
        /// </summary>
        public const string SettingsTag = "Security.Settings";
        public const string CommentTag = "Security.Settings.Comment";
        public const string InstanceIdTag = "Security.Settings.InstanceId";
        public const string LogInternalTag = "Security.Settings.LogInternal";
        public const string TitleTag = "Security.Settings.Title";
        public const string VersionTag = "Security.Settings.Version";

        #endregion

        #region Private members...

        private ILifetimeScope _scope;

        #endregion
        #region Construction

        /// <summary>
        /// Without a user id the facade runs anonymously. Reads are possible, but
        /// BeginTransactionAsync and SaveAsync throw until UserObjectId is set.
        /// </summary>
        public SecurityDataFacade(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        /// <summary>
        /// The authentication connection string is used only for password changes.
        /// </summary>
        public SecurityDataFacade(string connectionString, string authenticationConnectionString)
        {
            this.AuthenticationConnectionString = authenticationConnectionString;
            this.ConnectionString = connectionString;
        }

        public SecurityDataFacade(string connectionString, Guid userObjectId)
            : this(connectionString)
        {
            UserObjectId = userObjectId;
        }

        public SecurityDataFacade(string connectionString, string authenticationConnectionString, Guid userObjectId)
            : this(connectionString, authenticationConnectionString)
        {
            UserObjectId = userObjectId;
        }

        #endregion

        #region Private methods...

        /// <summary>
        /// With Guid.Empty the context is created without a user id. Otherwise the acting user is
        /// passed along to the context.
        /// </summary>
        private SecurityDataContext CreateDataContext()
        {
            if (UserObjectId == Guid.Empty)
            {
                return new SecurityDataContext(ConnectionString);
            }

            return new SecurityDataContext(ConnectionString, UserObjectId);
        }

        private SecurityDataContext CurrentContext { set; get; }

        private static async Task<IPermission> GetPermissionByNameAsync(string name, SecurityDataContext context)
        {
            // This read is untracked, so the returned permission is not attached to the context
            // that loaded it.
            return await context.Permissions.AsNoTracking().FirstOrDefaultAsync(p => p.Name == name);
        }

        private ILifetimeScope Scope
        {
            get
            {
                // The child lifetime scope is created on first use and owned by this facade. It is
                // released in Dispose or DisposeAsync, and after that a later access creates a new
                // one.
                return _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
            }
        }

        #endregion

        #region ISecurityDataFacade Members


        public string AuthenticationConnectionString { get; }

        public string ConnectionString { get; }

        /// <summary>Returns the user authenticated for this context. This can be NULL!</summary>
        public IUser CurrentUser
        {
            // The user is loaded lazily with its full graph and cached. The cache is cleared
            // whenever UserObjectId changes to a different value, so it always matches the current
            // id. With Guid.Empty the result is null and nothing is cached, so each read checks
            // again.
            get => _currentUser ??= 
                       UserObjectId == Guid.Empty ? 
                           null : 
                           GetUser(UserObjectId, true);
        } IUser _currentUser;

        /// <summary>Returns a unique Guid, identifying this security scheme; throws if not initialized</summary>
        public Guid InstanceId
        {
            get
            {
                // Once read successfully, the instance id is cached for the lifetime of the
                // facade, and later changes in the database are not picked up.
                if (_instanceId.HasValue) return _instanceId.Value;

                using (var context = CreateDataContext())
                {
                    var instanceId = context.Properties.FirstOrDefault(p => p.Name == InstanceIdTag);
                    // The property must exist and its string value must parse as a Guid. A missing
                    // property or an unparsable value leaves the cache empty and throws below.
                    // Because a failure is not cached, the next read tries the database again.
                    if (instanceId != null && Guid.TryParse(instanceId.ValueAsString, out var instanceIdData))
                    {
                        _instanceId = instanceIdData;
                    }

                    return _instanceId ?? throw new InvalidOperationException();
                }
            }
        }
        /// <summary>Guid reference of the logged on user the security model operates on</summary>
        public Guid UserObjectId
        {
            get { return _userObjectId; }
            set
            {
                // Assigning the same id again keeps the cached user, so no extra lookup takes
                // place.
                if (_userObjectId == value) return;
                _userObjectId = value;
                _currentUser = null;
            }
        } Guid _userObjectId;

        public IEnumerable<ILanguage> LanguagesReadonly
        {
            get
            {
                using (var context = CreateDataContext())
                {
                    return context.Languages.ToList();
                }
            }
        }

        public IEnumerable<IPermission> PermissionsReadonly
        {
            get
            {
                using (var context = CreateDataContext())
                {
                    return context.PermissionsReadonly.ToList();
                }
            }
        }

        public IEnumerable<IUser> UsersReadonly
        {
            get
            {
                using (var context = CreateDataContext())
                {
                    return context.UsersReadonly.ToList();
                }
            }
        }
        /// <summary>
        /// Adds an instance of a userpermission item to the model's user context
        /// </summary>
        /// <param name="userObjectId">Referenced user item</param>
        /// <param name="permissionObjectId">Referenced Permission item</param>
        public void AssignUserPermission(Guid userObjectId, Guid permissionObjectId)
        {
            var userPermission = new UserPermission(userObjectId, permissionObjectId);
            if (CurrentContext != null)
            {
                PermissionBehavior.SaveAsync(userPermission, CurrentContext).GetAwaiter().GetResult();
            }
            else
            {
                using (var context = CreateDataContext())
                {
                    PermissionBehavior.SaveAsync(userPermission, context).GetAwaiter().GetResult();
                }
            }
        }
        /// <summary>
        /// Adds an instance of a userpermission item to the model's user context
        /// </summary>
        /// <param name="userObjectId">Referenced user item</param>
        /// <param name="permissionObjectId">Referenced Permission item</param>
        public async Task AssignUserPermissionAsync(Guid userObjectId, Guid permissionObjectId)
        {
            var userPermission = new UserPermission(userObjectId, permissionObjectId);
            if (CurrentContext != null)
            {
                await PermissionBehavior.SaveAsync(userPermission, CurrentContext);
            }
            else
            {
                await using var context = CreateDataContext();
                
                await PermissionBehavior.SaveAsync(userPermission, context);
            }
        }
        /// <summary>
        /// Starts an atomic unit of work, taking place in one single transaction. 
        /// This transaction is handled internally by the database context, so the 
        /// responsibility of commiting or rolling back lies in the hand of the 
        /// consumer of this facade
        /// </summary>
        /// <exception cref="TransactionInProgressException"></exception>
        /// <exception cref="UnauthorizedAccessException"></exception>
        public async Task BeginTransactionAsync()
        {
            // Only one unit of work may be active per facade. A second begin throws instead of
            // replacing CurrentContext, which would leave the first transaction without an owner.
            if (CurrentContext != null)
            {
                throw new TransactionInProgressException();
            }
            // A transaction requires a known user. An anonymous facade (UserObjectId is
            // Guid.Empty) can still read and write through short-lived contexts, but it cannot
            // start a unit of work.
            if (UserObjectId == Guid.Empty)
            {
                throw new UnauthorizedAccessException("FAILED! Cannot create a transaction w/o a known, valid user");
            }

            // The transaction context is resolved from the lifetime scope instead of being created
            // with new. It always carries the acting user's id, because the check above rejects
            // Guid.Empty before this point. It stays in CurrentContext until a commit or rollback
            // clears it.
            CurrentContext = Scope.Resolve<SecurityDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
            // The connection is opened explicitly so it stays open for the whole unit of work.
            // Otherwise Entity Framework could open and close it for each command, and the
            // transaction started next needs that single open connection.
            await CurrentContext.Database.OpenConnectionAsync();
            await CurrentContext.Database.BeginTransactionAsync();
        }
        /// <summary>
        /// Commits the current unit of work to the physical database.
        /// </summary>
        /// <exception cref="InvalidOperationException">A unit of work was not started</exception>
        public async Task CommitTransactionAsync()
        {
            if (CurrentContext == null)
            {
                throw new InvalidOperationException("There is no current context");
            }

            // The context may hold no active transaction, for example if it has already been
            // completed elsewhere. In that case only the connection and the context are released.
            if (CurrentContext.Database.CurrentTransaction != null)
            {
                await CurrentContext.Database.CurrentTransaction.CommitAsync();
            }
            // The connection is closed and the context disposed even when there was no transaction
            // to commit. CurrentContext is reset last, so a later call to BeginTransactionAsync
            // succeeds.
            await CurrentContext.Database.CloseConnectionAsync();
            await CurrentContext.DisposeAsync();

            // From here on, every facade call falls back to creating its own short-lived context.
            CurrentContext = null;
        }
        /// <summary>
        /// Rolls back the current unit of work to its initial state.
        /// </summary>
        /// <exception cref="InvalidOperationException">A unit of work was not started</exception>
        public async Task RollbackTransactionAsync()
        {
            if (CurrentContext == null)
            {
                throw new InvalidOperationException("There is no current context");
            }

            // This mirrors the commit path. Rolling back, closing the connection, disposing the
            // context and clearing CurrentContext leave the facade ready for a new unit of work.
            if (CurrentContext.Database.CurrentTransaction != null)
            {
                await CurrentContext.Database.CurrentTransaction.RollbackAsync();
            }

            await CurrentContext.Database.CloseConnectionAsync();
            await CurrentContext.DisposeAsync();

            CurrentContext = null;
        }

        /// <summary>
        /// This method allows a subject to change the passwords for a specific user, as long as he has 
        /// the privilege to do so
        /// </summary>
        /// <param name="user">The user object the password are to be changed</param>
        /// <param name="oldPassword">The old password in plain text!</param>
        /// <param name="newPassword">The desired new password</param>
        /// <param name="suspendValidation">It is possible to suspend the validation of the old password
        /// with this parameter. However this requires another privilege handled by permission validation</param>
        /// <exception cref="InvalidOperationException">This action cannot not be part of a transaction</exception>
        public async Task ChangePasswordAsync(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation)
        {
            // A password change is refused while a unit of work is open. It always runs on its own
            // contexts, one for the security database and one for the authentication database, so
            // it never takes part in the caller's transaction.
            if (CurrentContext != null)
            {
                throw new InvalidOperationException("Cannot change a password, while a transaction is running");
            }

            await using var context = CreateDataContext();
            // The authentication context carries the acting user only when one is known. With
            // Guid.Empty it is created without a user id, in the same way CreateDataContext does
            // for the security context.
            var userContext = UserObjectId == Guid.Empty ?
                  new AuthenticationDataContext(AuthenticationConnectionString) :
                  new AuthenticationDataContext(AuthenticationConnectionString, UserObjectId);

            // The validation flag is inverted here. suspendValidation true means the old password
            // is not verified.
            await UserBehavior.ChangePasswordAsync(user, context, userContext, oldPassword, newPassword,
                    !suspendValidation);
        }
        /// <summary>
        /// Creates a permission, a new instance or returns an instance already stored
        /// in the database, having the same name.
        /// </summary>
        /// <param name="permissionName">name of the permission</param>
        /// <param name="translatedName">optional name of the permission, translated for localization</param>
        /// <param name="translationCulture">optional iso-identifier indicating the culture the permission naming belongs to</param>
        /// <returns>a permission instance</returns>
        public async Task<IPermission> CreatePermissionAsync(string permissionName, string translatedName, string translationCulture)
        {
            // Whether an existing permission with the same name is returned or a new one is
            // created is decided by the context's CreatePermissionAsync.
            if (CurrentContext != null)
            {
                return await CurrentContext.CreatePermissionAsync(permissionName, translatedName, translationCulture);
            }

            await using var context = CreateDataContext();
            return await context.CreatePermissionAsync(permissionName, translatedName, translationCulture);
        }
        /// <summary>
        /// Deletes the specified element in the data context by looking up the primary key specified in the 
        /// elements ObjectId or name
        /// </summary>
        public async Task DropAsync<T>(T element)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.DropAsync(element);
            }
            else
            {
                await using var context = CreateDataContext();

                await context.DropAsync(element);
            }
        }
        /// <summary>
        /// The assigned userpermission item will be removed from the model's user context
        /// </summary>
        /// <param name="userObjectId">Referenced user item</param>
        /// <param name="permissionObjectId">Referenced Permission item</param>
        public async Task DropUserPermissionAsync(Guid userObjectId, Guid permissionObjectId)
        {
            var userPermission = new UserPermission(userObjectId, permissionObjectId);
            if (CurrentContext != null)
            {
                await PermissionBehavior.DropAsync(userPermission, CurrentContext);
            }
            else
            {
                await using var context = CreateDataContext();

                await PermissionBehavior.DropAsync(userPermission, context);
            }
        }
        /// <summary>
        /// Finds a specific permission by id and deletes it along with all assigned 
        /// subpermissions
        /// </summary>
        /// <param name="permission"></param>
        public async Task DropSubPermissionsAsync(IPermission permission)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.DropSubPermissions(permission);
            }
            else
            {
                await using var context = CreateDataContext();

                await context.DropSubPermissions(permission);
            }
        }
        /// <summary>
        /// Executes a text as a sql script
        /// </summary>
        /// <param name="script"></param>
        /// <param name="isMultiPart"></param>
        public void ExecuteScript(string script, bool isMultiPart = true)
        {
            // Inside a transaction the script runs within it, so a rollback also undoes its
            // changes.
            if (CurrentContext != null)
            {
                CurrentContext.ExecuteScript(script, isMultiPart);
            }
            else
            {
                using var context = CreateDataContext();

                context.ExecuteScript(script, isMultiPart);
            }
        }
        /// <summary>
        /// Executes a text as a sql script
        /// </summary>
        /// <param name="script"></param>
        /// <param name="isMultiPart"></param>
        public async Task ExecuteScriptAsync(string script, bool isMultiPart = true)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.ExecuteScriptAsync(script, isMultiPart);
            }
            else
            {
                await using var context = CreateDataContext();
                await context.ExecuteScriptAsync(script, isMultiPart);
            }
        }
        /// <summary>
        /// Tries to find a specific instance of the type specified, identified by its
        /// primary key
        /// </summary>
        /// <typeparam name="T">expected type</typeparam>
        /// <param name="objectId">GUID identifying the primary key</param>
        /// <returns>An instantiated IInterface contract, if found or NULL otherwise</returns>
        public T Find<T>(Guid objectId)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return CurrentContext.Find<T>(objectId);
            }
            
            using (var context = CreateDataContext())
            {
                return context.Find<T>(objectId);
            }
        }

        public async Task<T> FindAsync<T>(Guid objectId)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.FindAsync<T>(objectId);
            }

            await using var context = CreateDataContext();
            return await context.FindAsync<T>(objectId);
        }
        /// <summary>
        /// Find an instance of a domainmodel type in the specified database context,
        /// using its unique name as search argument.
        /// </summary>
        /// <typeparam name="T">expected type</typeparam>
        /// <param name="name">unique name of the element</param>
        /// <returns>an instance of the expected type, or null if could not be found</returns>
        public T FindByName<T>(string name)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return CurrentContext.FindByName<T>(name);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            using (var context = CreateDataContext())
            {
                return context.FindByName<T>(name);
            }
        }

        /// <summary>
        /// Find an instance of a domainmodel type in the specified database context,
        /// using its unique name as search argument.
        /// </summary>
        /// <typeparam name="T">expected type</typeparam>
        /// <param name="name">unique name of the element</param>
        /// <returns>an instance of the expected type, or null if could not be found</returns>
        public async Task<T> FindByNameAsync<T>(string name)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.FindByNameAsync<T>(name);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            await using var context = CreateDataContext();
            return await context.FindByNameAsync<T>(name);
        }

        /// <summary>
        /// The list is produced by the context's GetList method. Without a transaction it comes
        /// from a short-lived context that is disposed on return.
        /// </summary>
        public IEnumerable<T> GetList<T>(bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetList<T>(fullGraph);
            }

            using (var context = CreateDataContext())
            {
                return context.GetList<T>(fullGraph);
            }
        }

        /// <summary>
        /// Returns all instances of a domainmodel type stored in the database.
        /// </summary>
        public async Task<IEnumerable<T>> GetListAsync<T>(bool fullGraph = false)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.GetListAsync<T>(fullGraph);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            await using var context = CreateDataContext();
            return await context.GetListAsync<T>(fullGraph);
        }


        public IPermission GetPermission(Guid objectId, bool fullGraph = true)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return CurrentContext.GetPermission(objectId, fullGraph);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            using (var context = CreateDataContext())
            {
                return context.GetPermission(objectId, fullGraph);
            }
        }

        public async Task<IPermission> GetPermissionAsync(Guid objectId, bool fullGraph = true)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.GetPermissionAsync(objectId, fullGraph);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            await using var context = CreateDataContext();
            return await context.GetPermissionAsync(objectId, fullGraph);
        }

        public IPermission GetPermissionByName(string name)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                // The result is the first permission with a matching name, or null if none
                // matches. Unlike the private static helper, these lookups keep tracking enabled.
                return CurrentContext.Permissions.FirstOrDefault(p => p.Name == name);
            }

            using (var context = CreateDataContext())
            {
               return context.Permissions.FirstOrDefault(p => p.Name == name);
            }
        }

        /// <summary>
        /// Finds a permission in the database, using its unique name as search argument.
        /// </summary>
        public async Task<IPermission> GetPermissionByNameAsync(string name)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.Permissions.FirstOrDefaultAsync(p => p.Name == name);
            }

            //
            // If this is called outside any context, we create a 
            // context and connect 
            await using var context = CreateDataContext();
            return await context.Permissions.FirstOrDefaultAsync(p => p.Name == name);
        }

        /// <summary>
        /// Simply returns all permmissions that are currently stored in the
        /// database. This method has been created in order to avoid redundant queries
        /// against the database for large amounts of permissions. 
        /// 
        /// Since the number of permissions are fairly low, the permissions are simple
        /// loaded to memory and returned by this method.
        /// </summary>
        /// <param name="fullGraph">Indicates if the full graphs for all elements should
        /// be fetched from the database</param>
        /// <param name="refreshCache">indicates if the cache should be refreshed</param>
        /// <returns></returns>
        public IEnumerable<IPermission> GetPermissions(bool fullGraph = false, bool refreshCache = false)
        {
            // The cache is served only when it holds at least one permission. An empty result from
            // the database is therefore never cached, and the next call queries again.
            if (!refreshCache &&
                _cachedPermissions != null &&
                _cachedPermissions.Any())
            {
                // The cached list is returned regardless of the fullGraph value passed now. Pass
                // refreshCache to reload it with the requested graph depth.
                return _cachedPermissions;
            }

            if (CurrentContext != null)
            {
                _cachedPermissions = GetList<IPermission>(fullGraph).ToList();
            }
            else
            {
                using (CreateDataContext())
                {
                    _cachedPermissions = GetList<IPermission>().ToList();
                }
            }

            return _cachedPermissions;
        }

        /// <summary>
        /// Simply returns all permmissions that are currently stored in the
        /// database. This method has been created in order to avoid redundant queries
        /// against the database for large amounts of permissions. 
        /// 
        /// Since the number of permissions are fairly low, the permissions are simple
        /// loaded to memory and returned by this method.
        /// </summary>
        /// <param name="fullGraph">Indicates if the full graphs for all elements should
        /// be fetched from the database</param>
        /// <param name="refreshCache">indicates if the cache should be refreshed</param>
        /// <returns></returns>
        public async Task<IEnumerable<IPermission>> GetPermissionsAsync(bool fullGraph = false, bool refreshCache = false)
        {
            // The same cache rule applies as in the synchronous version. A non-empty cached list
            // wins unless refreshCache is set, whatever fullGraph is requested.
            if (!refreshCache &&
                _cachedPermissions != null &&
                _cachedPermissions.Any())
            {
                return _cachedPermissions;
            }

            IEnumerable<IPermission> permissions;
            if (CurrentContext != null)
            {
                permissions = await GetListAsync<IPermission>(fullGraph);
            }
            else
            {
                await using var context = CreateDataContext();
                permissions = await GetListAsync<IPermission>();
            }

            // The result is materialised before it is cached, so that repeated enumeration does
            // not query again.
            _cachedPermissions = permissions.ToList();

            return _cachedPermissions;
        }

        /// <summary>
        /// Tries to find a specific instance of the type specified, identified by its
        /// primary key
        /// </summary>
        public IDataProperty GetProperty(Guid propertyId)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                // Find checks the context's tracked entities before querying. Inside a transaction
                // it can therefore return an instance already loaded or changed there.
                return CurrentContext.Properties.Find(propertyId);
            }

            using (var context = CreateDataContext())
            {
               return context.Properties.Find(propertyId);
            }        
        }

        /// <summary>
        /// Tries to find a specific instance of the type specified, identified by its
        /// primary key
        /// </summary>
        public async Task<IDataProperty> GetPropertyAsync(Guid propertyId)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.Properties.FindAsync(propertyId);
            }

            await using var context = CreateDataContext();
            return await context.Properties.FindAsync(propertyId);
        }

        /// <summary>
        /// Returns a data entity by its name
        /// </summary>
        /// <param name="propertyName">name of the property to return</param>
        /// <returns>a datatype object, if found</returns>
        public IDataProperty GetPropertyByName(string propertyName)
        {
            // This lookup always uses a new context, even while a transaction is open. Uncommitted
            // property changes from that transaction are therefore not visible here.
            using (var context = CreateDataContext())
            {
               return context.Properties.FirstOrDefault(p => p.Name == propertyName);
            }        
        }

        /// <summary>
        /// Returns a data entity by its name
        /// </summary>
        /// <param name="propertyName">name of the property to return</param>
        /// <returns>a datatype object, if found</returns>
        public async Task<IDataProperty> GetPropertyByNameAsync(string propertyName)
        {
            await using var context = CreateDataContext();
            return await context.Properties.FirstOrDefaultAsync(p => p.Name == propertyName);
        }

        /// <summary>
        /// This method allows to access a specific propertygroup, specified by its objectid.
        /// </summary>
        /// <param name="groupObjectId">ID of the group to locate</param>
        /// <param name="fullGraph"></param>
        /// <returns>An instance of <see cref="IPropertyGroup"/> if found, or NULL otherwise</returns>
        public IPropertyGroup GetPropertyGroup(Guid groupObjectId, bool fullGraph = true)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return CurrentContext.GetPropertyGroup(groupObjectId, fullGraph);
            }

            using (var context = CreateDataContext())
            {
                return context.GetPropertyGroup(groupObjectId, true);
            }        
        }

        /// <summary>
        /// This method allows to access a specific propertygroup, specified by its objectid.
        /// </summary>
        /// <param name="groupObjectId">ID of the group to locate</param>
        /// <param name="fullGraph"></param>
        /// <returns>An instance of <see cref="IPropertyGroup"/> if found, or NULL otherwise</returns>
        public async Task<IPropertyGroup> GetPropertyGroupAsync(Guid groupObjectId, bool fullGraph = true)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return await CurrentContext.GetPropertyGroupAsync(groupObjectId, fullGraph);
            }

            await using var context = CreateDataContext();
            return await context.GetPropertyGroupAsync(groupObjectId, true);
        }

        /// <summary>
        /// Locates a user using the specified id as primary key for lookup, using a newly
        /// created datacontext
        /// </summary>
        public IUser GetUser(Guid userObjectId, bool fullGraph = true)
        {
            // The full graph is read without tracking and includes the permission assignments and
            // both property collections. Without the full graph, Find returns only the user row.
            // This method always uses a new context, so it cannot see data from an open
            // transaction.
            using (var context = CreateDataContext())
            {
               return fullGraph ?
                             context.Users.AsNoTracking().
                                   Include(i => i.UserPermissionInstances).
                                   ThenInclude(ti => ti.PermissionInstance).
                                   Include(i => i.PrivatePropertiesInstances).
                                   Include(i => i.PublicPropertiesInstances).
                                   FirstOrDefault(p => p.ObjectId == userObjectId) :
                             context.Users.Find(userObjectId);
            }          
        }

        /// <summary>
        /// Locates a user using the specified id as primary key for lookup, using a newly
        /// created datacontext
        /// </summary>
        public async Task<IUser> GetUserAsync(Guid userObjectId, bool fullGraph = true)
        {
            await using var context = CreateDataContext();
            return fullGraph ?
                await context.Users.AsNoTracking().
                    Include(i => i.UserPermissionInstances).
                    ThenInclude(ti => ti.PermissionInstance).
                    Include(i => i.PrivatePropertiesInstances).
                    Include(i => i.PublicPropertiesInstances).
                    FirstOrDefaultAsync(p => p.ObjectId == userObjectId):
                await context.Users.FindAsync(userObjectId);
        }

        /// <summary>
        /// Locates a user using the specified name as search argument
        /// </summary>
        public IUser GetUserByName(string name)
        {
            using (var context = CreateDataContext())
            {
               return context.Users.FirstOrDefault(p => p.Name == name);
            }
        }

        /// <summary>
        /// Locates a user using the specified name as search argument
        /// </summary>
        public async Task<IUser> GetUserByNameAsync(string name)
        {
            await using var context = CreateDataContext();
            return await context.Users.FirstOrDefaultAsync(p => p.Name == name);
        }

        /// <summary>
        /// Locates the users from the modelcontext based on the specified user ids.
        /// </summary>
        public IEnumerable<IUser> GetUsersById(IEnumerable<Guid> userIds)
        {
            using (var context = CreateDataContext())
            {
               // The id list is translated into the query, so an empty list returns an empty
               // result. Ids with no matching user are simply absent from the result.
               return context.Users.AsNoTracking().Where(
                   p => userIds.Any(a => a == p.ObjectId)).ToList();
            }               
        }

        /// <summary>
        /// Locates the users from the modelcontext based on the specified user ids.
        /// </summary>
        public async Task<IEnumerable<IUser>> GetUsersByIdAsync(IEnumerable<Guid> userIds)
        {
            await using var context = CreateDataContext();
            return await context.Users.AsNoTracking().Where(
                p => userIds.Any(a => a == p.ObjectId)).ToListAsync();
        }

        /// <summary>
        /// Returns all permissions that are assigned to a specific user,
        /// this includes all subpermissions under the permissiontree that are
        /// assigned to all permissiongroups, the user is a member of.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <param name="effective">indicates if we are requesting for effective
        /// permissions (group permissions included)</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public IEnumerable<IPermission> GetPermissionsForUser(Guid userObjectId, bool effective = false)
        {
            using (SecurityDataContext context = CreateDataContext())
            {
                return context.GetPermissionsForUser(userObjectId, effective);
            }
        }

        /// <summary>
        /// Returns all permissions that are assigned to a specific user,
        /// this includes all subpermissions under the permissiontree that are
        /// assigned to all permissiongroups, the user is a member of.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <param name="effective">indicates if we are requesting for effective
        /// permissions (group permissions included)</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public async Task<IEnumerable<IPermission>> GetPermissionsForUserAsync(Guid userObjectId, bool effective = false)
        {
            await using var context = CreateDataContext();
            return await context.GetPermissionsForUserAsync(userObjectId, effective);
        }

        /// <summary>
        /// Convenience method to return the effective permissions (through permission or
        /// group membership) for a specific user.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public IEnumerable<IPermission> GetEffectivePermissionsForUser(Guid userObjectId)
        {
            using (SecurityDataContext context = CreateDataContext())
            {
                return context.GetEffectivePermissionsForUser(userObjectId);
            }
        }

        /// <summary>
        /// Convenience method to return the effective permissions (through permission or
        /// group membership) for a specific user.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public async Task<IEnumerable<IPermission>> GetEffectivePermissionsForUserAsync(Guid userObjectId)
        {
            await using var context = CreateDataContext();
            return await context.GetEffectivePermissionsForUserAsync(userObjectId);
        }

        /// <summary>
        /// Convenience method to return the explicit permissions (by direct permission) for a 
        /// specific user, excluding any permissions that may be passed onto the user in relation
        /// to membership in a permissiongroup.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public IEnumerable<IPermission> GetExplicitPermissionsForUser(Guid userObjectId)
        {            
            using (SecurityDataContext context = CreateDataContext())
            {
                return context.GetPermissionsForUser(userObjectId, false);
            }
        }

        /// <summary>
        /// Convenience method to return the explicit permissions (by direct permission) for a 
        /// specific user, excluding any permissions that may be passed onto the user in relation
        /// to membership in a permissiongroup.
        /// </summary>
        /// <param name="userObjectId">id of the user, we request permissions for</param>
        /// <returns>All permissions assigned to the specified user</returns>
        public async Task<IEnumerable<IPermission>> GetExpicitPermissionsForUserAsync(Guid userObjectId)
        {
            await using var context = CreateDataContext();
            return await context.GetPermissionsForUserAsync(userObjectId, false);
        }

        /// <summary>
        /// stores the specific element into the current database, overwriting an
        /// element having the same primarykey, if it can be identified
        /// </summary>
        /// <typeparam name="T">Type of element to store</typeparam>
        /// <param name="element">The element to store</param>
        public async Task SaveAsync<T>(T element, params object[] args)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.SaveAsync(element, args);
            }
            else
            {
                // Without a transaction, saving still requires a known user. The short-lived
                // context for the save is resolved from the scope with that user's id, like the
                // transaction context.
                if (UserObjectId == Guid.Empty)
                {
                    throw new UnauthorizedAccessException("FAILED! Cannot create a transaction w/o a known, valid user");
                }
                // This context is disposed when the method ends. Any changes written by the save
                // happen inside this call alone.
                await using var context = Scope.Resolve<SecurityDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
                await context.SaveAsync(element, args);
            }
        }

        /// <summary>
        /// Saves the updated private userproperties for this user into the database
        /// </summary>
        /// <param name="user">User to update properties for</param>
        public async Task SavePrivateUserPropertiesAsync(IUser user)
        {
            // Only the concrete User data type is accepted here. Any other IUser implementation is
            // rejected by the guard before a context is touched.
            var dataUser = Guard.ArgumentIsOfType<User>(user);
            if (CurrentContext != null)
            {
                await UserBehavior.SavePrivatePropertiesAsync(dataUser, CurrentContext);
            }
            else
            {
                await using var context = CreateDataContext();
                await UserBehavior.SavePrivatePropertiesAsync(dataUser, context);
            }
        }

        /// <summary>
        /// Saves all the dataproperties assigned to the spcified user object
        /// </summary>
        /// <param name="user">The user to store properties for</param>
        /// <param name="isPrivateProperties">true if the properties are private, otherwise false</param>
        public async Task SaveUserPropertiesAsync(IUser user, bool isPrivateProperties)
        {
            // The same concrete-type requirement applies as for private properties.
            var dataUser = Guard.ArgumentIsOfType<User>(user);

            if (CurrentContext != null)
            {
                await UserBehavior.SavePropertiesAsync(dataUser, isPrivateProperties, CurrentContext);
            }
            else
            {
                await using var context = CreateDataContext();

                await UserBehavior.SavePropertiesAsync(dataUser, isPrivateProperties, context);
            }
        }

        /// <summary>
        /// Updates the subpermissions assigned to the specified permission
        /// </summary>
        /// <param name="permission">The permission to store the subpermissions for</param>
        public async Task UpdateSubPermissionsAsync(IPermission permission)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.UpdateSubPermissions(permission);
            }
            else
            {
                await using var context = CreateDataContext();
                await context.UpdateSubPermissions(permission);
            }
        }

        /// <summary>
        /// Validates execution permission for the specified field, for the specified
        /// user.
        /// </summary>
        /// <param name="userObjectid">The user being validated</param>
        /// <param name="fieldObjectId">The field being validated</param>
        /// <returns>true, if the user has read permission on the specified property</returns>
        public bool UserCanReadField(Guid userObjectid, Guid fieldObjectId)
        {
            //
            // If called from within the contextmanager, we use the
            // existing context and connection...
            if (CurrentContext != null)
            {
                return CurrentContext.UserCanReadField(userObjectid, fieldObjectId);
            }

            // Without a transaction, any failure during the check, including a failure to connect,
            // is reported as no access (false) instead of being thrown. Inside a transaction the
            // exception from the context propagates unchanged.
            using (var context = CreateDataContext())
            {
                try
                {
                    context.Database.OpenConnection();
                    return context.UserCanReadField(userObjectid, fieldObjectId);
                }
                catch (Exception)
                {
                    return false;
                }
                finally
                {
                    // Closing the connection in finally releases it whether the check succeeded or
                    // failed.
                    context.Database.CloseConnection();
                }
            }            
        }

        /// <summary>
        /// Validates a specific permission for a specific guid reference. The access mode is typically
        /// indicating read, write or execute access for this specific reference modeled under the
        /// permission in question.
        /// </summary>
        /// <param name="userObjectId">Reference to the user object</param>
        /// <param name="referenceObjectId">Points to the  (domain model object id), typically the permission.objectId</param>
        /// <param name="accessMode">The type of access to test for on this reference</param>
        /// <returns>a boolean value indicating if the user has permission or not</returns>
        public bool ValidateAccessForUser(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            // Access checks always run on a new context and ignore any open transaction.
            using (var context = CreateDataContext())
            {
                return context.ValidateAccessPermission(userObjectId, referenceObjectId, accessMode);
            }
        }

        /// <summary>
        /// Validates a specific permission for a specific guid reference. The access mode is typically
        /// indicating read, write or execute access for this specific reference modeled under the
        /// permission in question.
        /// </summary>
        /// <param name="userObjectId">Reference to the user object</param>
        /// <param name="referenceObjectId">Points to the  (domain model object id), typically the permission.objectId</param>
        /// <param name="accessMode">The type of access to test for on this reference</param>
        /// <returns>a boolean value indicating if the user has permission or not</returns>
        public async Task<bool> ValidateAccessForUserAsync(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            await using var context = CreateDataContext();
            return await context.ValidateAccessPermissionAsync(userObjectId, referenceObjectId, accessMode);
        }

        /// <summary>
        /// A name that parses as a Guid is treated as the permission's object id and goes straight
        /// to the Guid overload, so no name lookup is done for it. A name that does not parse is
        /// looked up, and an unknown name yields false rather than an exception. This method always
        /// opens its own short-lived context, even while a transaction is running.
        /// </summary>
        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, string name)
        {
            await using var context = CreateDataContext();
            if (Guid.TryParse(name, out var permissionObjectId))
            {
                return await ValidatePermissionForUserAsync(userObjectId, permissionObjectId);
            }

            var permission = await GetPermissionByNameAsync(name, context);
            if (permission == null)
            {
                return false;
            }

            return await context.ValidatePermissionForUserAsync(userObjectId, permission.ObjectId);
        }

        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, Guid permissionObjectId)
        {
            await using var context = CreateDataContext();
            return await context.ValidatePermissionForUserAsync(userObjectId, permissionObjectId);
        }

        #endregion

        #region Implementations of IDataFacadeBase...

        private bool _isDisposed;

        private IList<IPermission> _cachedPermissions;

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }


        private void Dispose(bool disposing)
        {
            // Disposal is idempotent, so a second call does nothing.
            if (_isDisposed) return;

            if (disposing)
            {
                // Only the lifetime scope owned by the facade is released here. An open
                // transaction context in CurrentContext is not touched by disposal and must be
                // ended with commit or rollback.
                _scope?.Dispose();
                _scope = null;
            }

            _isDisposed = true;
        }

        public async ValueTask DisposeAsync()
        {
            // The async core releases the scope and sets the disposed flag. The following
            // Dispose(false) then sees that flag and returns immediately.
            await this.DisposeAsyncCore();

            this.Dispose(false);
            GC.SuppressFinalize(this);
        }

        private async ValueTask DisposeAsyncCore()
        {
            if (_isDisposed) return;

            if (_scope != null)
            {
                // ConfigureAwait(false) is used so that disposal does not resume on a captured
                // synchronisation context.
                await _scope.DisposeAsync().ConfigureAwait(false);
                _scope = null;
            }
            
            _isDisposed = true;
        }
        #endregion


        private Guid? _instanceId;
    }
}
