using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Security;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Crypto;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Security.Contracts;
using braraVio.Security.Contracts.Diagnostics;
using braraVio.Security.Data;
using TB.ComponentModel;

namespace braraVio.Security.Shared
{
    /// <summary>
    /// Represents a security context in the system, providing functionality for authentication, authorization, and management of permissions.
    /// </summary>
    public sealed class SecurityContext : ISecurityContext
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityContext"/> class.
        /// </summary>
        /// <param name="connectionString">The database connection string.</param>
        public SecurityContext(string connectionString)
            : this(connectionString, connectionString)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SecurityContext"/> class with separate connection strings for authentication.
        /// </summary>
        /// <param name="connectionString">The database connection string.</param>
        /// <param name="authenticationConnectionString">The authentication database connection string.</param>
        public SecurityContext(string connectionString, string authenticationConnectionString)
        {
            ConnectionString = connectionString;
            AuthenticationConnectionString = authenticationConnectionString;
            // Runs during construction, so the lifetime scope and cache get resolved here and must
            // already be available in ComponentFactory.CurrentScope.
            RegisterLocalCache();
        }
        #endregion

        #region Public Constants
        /// <summary>
        /// The name of the administrator user.
        /// </summary>
        public const string AdminstratorName = @"ADMIN";

        /// <summary>
        /// The name of the administrator group.
        /// </summary>
        public const string AdminstratorGroupName = @"Administratoren";

        /// <summary>
        /// The tag for the comment property.
        /// </summary>
        public const string CommentTag = @"Security.Settings.Comment";

        /// <summary>
        /// The tag for the title property.
        /// </summary>
        public const string TitleTag = @"Security.Settings.Title";

        /// <summary>
        /// The context tag.
        /// </summary>
        public const string ContextTag = "securityContext";

        /// <summary>
        /// The instance ID tag.
        /// </summary>
        public const string InstanceIdTag = "Security.Settings.InstanceId";

        /// <summary>
        /// The properties tag.
        /// </summary>
        public const string PropertiesTag = @"Security.Settings";
        #endregion

        #region Private static fields
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(SecurityContext));
        #endregion

        #region Private fields
        private string _comment;
        private Guid _instanceId;

        private bool _isDisposed;
        private IBraraVioCache _localCache;
        private ILifetimeScope _scope;
        private string _title;
        private string _moduleName;
        private ISecurityDataFacade _dataFacade;
        private IUser _currentUser;
        #endregion

        #region Events
        private event EventHandler<SessionInfoEventArgs> _userLoggedIn;

        /// <summary>
        /// Occurs when a user has logged in.
        /// </summary>
        public event EventHandler<SessionInfoEventArgs> UserLoggedIn
        {
            add { _userLoggedIn += value; }
            remove { _userLoggedIn -= value; }
        }

        private void OnUserLoggedIn(SessionInfoEventArgs args)
        {
            _userLoggedIn?.Invoke(this, args);
        }

        private async Task OnUserLoggedInAsync(SessionInfoEventArgs args)
        {
            // The handler is copied to a local first, so an unsubscribe between the null check and
            // the call cannot leave a null delegate.
            var handler = _userLoggedIn;
            if (handler != null)
            {
                await Task.Run(() => handler(this, args));
            }
        }

        private event EventHandler<SessionInfoEventArgs> _userLoggedOff;

        /// <summary>
        /// Occurs when a user has logged off.
        /// </summary>
        public event EventHandler<SessionInfoEventArgs> UserLoggedOff
        {
            add { _userLoggedOff += value; }
            remove { _userLoggedOff -= value; }
        }

        private void OnUserLoggedOff(SessionInfoEventArgs args)
        {
            _userLoggedOff?.Invoke(this, args);
        }

        private async Task OnUserLoggedOffAsync(SessionInfoEventArgs args)
        {
            var handler = _userLoggedOff;
            if (handler != null)
            {
                await Task.Run(() => handler(this, args));
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the authentication database connection string.
        /// </summary>
        public string AuthenticationConnectionString { get; }

        /// <summary>
        /// Gets or sets the database connection string.
        /// </summary>
        public string ConnectionString { get; set; }

        /// <summary>
        /// Gets the instance id.
        /// </summary>
        public Guid InstanceId
        {
            get
            {
                // Guid.Empty means "not loaded yet". Once loaded, the value is cached for the
                // lifetime of this instance.
                if (_instanceId != Guid.Empty)
                {
                    return _instanceId;
                }

                var p = SecurityDataFacade.FindByName<IDataProperty>(InstanceIdTag);

                if (p == null)
                {
                    throw new EntryNotFoundException();
                }

                // The stored property value is converted with UniversalTypeConverter. A value that
                // cannot be converted makes the getter throw.
                _instanceId = p.Value.To<Guid>();

                return _instanceId;
            }
        }

        /// <summary>
        /// Gets or sets the name of the module.
        /// </summary>
        public string ModuleName
        {
            // With no module name set, the runtime type name is used, giving "SecurityContext".
            get { return _moduleName ?? GetType().Name; }

            set { _moduleName = value; }
        }

        /// <summary>
        /// Gets the provider name.
        /// </summary>
        public string Provider
        {
            get { return GetType().FullName; }
        }

        /// <summary>
        /// Gets or sets the Autofac lifetime scope.
        /// </summary>
        public ILifetimeScope Scope
        {
            // The scope is created lazily as a child of the current global scope and is disposed
            // together with this context.
            get { return _scope ?? (_scope = ComponentFactory.CurrentScope.BeginLifetimeScope()); }
            set { _scope = value; }
        }
        #endregion

        #region Context members
        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        public string Comment
        {
            get { return _comment; }

            set { _comment = value; }
        }

        /// <summary>
        /// Gets or sets the name of the current user.
        /// </summary>
        public IUser CurrentUser
        {
            get { return _currentUser; }
            private set { _currentUser = value; }
        }

        /// <summary>
        /// Gets the machine name.
        /// </summary>
        public string MachineName
        {
            get { return Environment.MachineName; }
        }

        /// <summary>
        /// Gets the permissions.
        /// </summary>
        public IPermissions Permissions
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        public IDataProperties Properties
        {
            get { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Gets the security data facade.
        /// </summary>
        public ISecurityDataFacade SecurityDataFacade
        {
            get
            {
                if (_dataFacade != null)
                {
                    return _dataFacade;
                }

                // The facade is created once and then kept. Whether it gets a user id depends on
                // CurrentUser at the time of first access, which is why login clears it.
                if (CurrentUser == null)
                {
                    _dataFacade = Scope.Resolve<ISecurityDataFacade>(
                        new NamedParameter("connectionString", ConnectionString),
                        new NamedParameter("authenticationConnectionString", AuthenticationConnectionString));
                }
                else
                {
                    _dataFacade = Scope.Resolve<ISecurityDataFacade>(
                        new NamedParameter("connectionString", ConnectionString),
                        new NamedParameter("authenticationConnectionString", AuthenticationConnectionString),
                        new NamedParameter("userObjectId", CurrentUser.ObjectId));
                }

                return _dataFacade;
            }
        }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        public string Title
        {
            get { return _title; }

            set { _title = value; }
        }

        /// <summary>
        /// Gets the user collection.
        /// </summary>
        public IUsers Users
        {
            get { throw new NotImplementedException(); }
        }
        #endregion

        #region Implementation of interface ISecurityContext
        /// <summary>
        /// Gets all users synchronously.
        /// </summary>
        public IEnumerable<IUser> AllUsers
        {
            get { return SecurityDataFacade.UsersReadonly; }
        }

        /// <summary>
        /// Gets all active users synchronously.
        /// </summary>
        public IEnumerable<IUser> AllActiveUsers
        {
            // Filters in memory over the full user list each time it is enumerated.
            get { return AllUsers.Where(p => !p.IsLocked && !p.IsRetired); }
        }

        /// <summary>
        /// Gets all permissions synchronously.
        /// </summary>
        public IEnumerable<IPermission> AllPermissions
        {
            get { return SecurityDataFacade.PermissionsReadonly.ToList(); }
        }

        private IBraraVioCache LocalCache
        {
            get { return _localCache ?? (_localCache = Scope.Resolve<IBraraVioCache>()); }
        }
        #endregion

        #region <<Framework compatibility methods (synchronous)>>
        /// <summary>
        /// Changes the password synchronously.
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <param name="newPassword">The new password.</param>
        /// <param name="suspendValidation">if set to <c>true</c>, suspends validation.</param>
        public void ChangePassword(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation = false)
        {
            // This waits for the facade's task synchronously.
            SecurityDataFacade.ChangePasswordAsync(user, oldPassword, newPassword, suspendValidation).GetAwaiter().GetResult();
        }

        /// <summary>
        /// Clears all caches.
        /// </summary>
        public void ClearCaches()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Creates the context element.
        /// </summary>
        /// <returns></returns>
        public XElement CreateContextElement()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets the permission referred by the ID or name.
        /// </summary>
        /// <param name="objectIdOrName">The object id or name.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns></returns>
        /// <exception cref="ArgumentException"></exception>
        public IPermission GetPermission(object objectIdOrName, bool fullGraph = true)
        {
            // Only Guid and string keys are supported. A null key fails on GetType() with a
            // NullReferenceException rather than an ArgumentException.
            return objectIdOrName switch
            {
                Guid id => SecurityDataFacade.GetPermission(id, fullGraph),
                string name => SecurityDataFacade.GetPermissionByName(name),
                _ => throw new ArgumentException(objectIdOrName.GetType().Name + " cannot be parsed into a Guid or string"),
            };
        }

        /// <summary>
        /// Gets the sub permissions for a permission.
        /// </summary>
        /// <param name="objectId">The permission object id.</param>
        /// <returns></returns>
        /// <exception cref="NotImplementedException"></exception>
        public IEnumerable<IPermission> GetSubPermissionsFor(Guid objectId)
        {
            // The permission is loaded first, so an unknown id fails in the facade before the
            // NotImplementedException is reached.
            SecurityDataFacade.GetPermission(objectId, true);
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets the user referred by the ID or name.
        /// </summary>
        /// <param name="objectIdOrName">The object id or name.</param>
        /// <returns></returns>
        /// <exception cref="ArgumentException"></exception>
        public IUser GetUser(object objectIdOrName)
        {
            return objectIdOrName switch
            {
                Guid id => SecurityDataFacade.GetUser(id, true),
                string name => SecurityDataFacade.GetUserByName(name),
                _ => throw new ArgumentException(objectIdOrName.GetType().Name + " cannot be parsed into a Guid or string"),
            };
        }

        /// <summary>
        /// Gets the users by their ID.
        /// </summary>
        /// <param name="userIds">The user IDs.</param>
        /// <returns></returns>
        public IEnumerable<IUser> GetUsersById(IEnumerable<Guid> userIds)
        {
            return SecurityDataFacade.GetUsersById(userIds);
        }

        /// <summary>
        /// Gets the users for a permission.
        /// </summary>
        /// <param name="permissionObjectId">The permission object ID.</param>
        /// <param name="recursive">if set to <c>true</c>, recursive.</param>
        /// <returns></returns>
        /// <exception cref="NotImplementedException"></exception>
        public IEnumerable<IUser> GetUsersForPermission(Guid permissionObjectId, bool recursive = false)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Gets the permissions for a user.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <returns></returns>
        public IEnumerable<IPermission> GetUserPermissions(Guid userObjectId)
        {
            return SecurityDataFacade.GetEffectivePermissionsForUser(userObjectId);
        }

        /// <summary>
        /// Logins the user with the provided credential.
        /// </summary>
        /// <param name="credential">The user's credential.</param>
        /// <param name="options">The options.</param>
        /// <returns>SessionInfo.</returns>
        /// <exception cref="Exception">Wrapper for occured exceptions.</exception>
        public ISessionInfo Login(NetworkCredential credential, ILoginOptions options = null)
        {
            try
            {
                // Each login replaces SessionInfo, so a failed attempt also leaves a denial reason
                // behind for later readers.
                SessionInfo = Scope.Resolve<ISessionInfo>();

                // Name matching is case-sensitive ordinal, and the first match wins if two users
                // share a name.
                var user = AllUsers.FirstOrDefault(p => p.Name == credential.UserName);

                // Failure reasons are checked in a fixed order: unknown, locked, retired, then
                // password. The password hash is only checked for users who pass the earlier
                // checks.
                if (user == null)
                {
                    SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserUnknown;
                    return SessionInfo;
                }

                if (user.IsLocked)
                {
                    SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserLocked;
                    return SessionInfo;
                }

                if (user.IsRetired)
                {
                    SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserRetired;
                    return SessionInfo;
                }

                if (!ValidatePassword(user, credential))
                {
                    SessionInfo.SecurityDenialReason = InvalidCredentialReason.InvalidCredentials;
                    return SessionInfo;
                }

                CurrentUser = user;
                // The id is copied onto the existing facade first, and the facade is disposed a
                // few lines below. The next read of SecurityDataFacade resolves a fresh one.
                if (_dataFacade != null)
                {
                    _dataFacade.UserObjectId = user.ObjectId;
                }

                SessionInfo.SecurityDenialReason = InvalidCredentialReason.None;
                // Reading InstanceId can go to the database. It throws EntryNotFoundException when
                // the instance id property is missing, and the catch below logs and rethrows that.
                SessionInfo.SecurityInstanceId = InstanceId;
                SessionInfo.UserObjectId = user.ObjectId;

                // The facade was created for the previous user, or for none. Dropping it means the
                // next access resolves a new one bound to the logged-in user's ObjectId.
                _dataFacade?.Dispose();
                _dataFacade = null;

                OnUserLoggedIn(new SessionInfoEventArgs(SessionInfo));

                return SessionInfo;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Logins the user with the provided credential and instance ID.
        /// </summary>
        /// <param name="credential">The user's credential.</param>
        /// <param name="instanceId">The instance id.</param>
        /// <param name="options">The options.</param>
        /// <returns>SessionInfo.</returns>
        /// <exception cref="NotImplementedException"></exception>
        public ISessionInfo Login(NetworkCredential credential, Guid instanceId, ILoginOptions options = null)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Logs the user off.
        /// </summary>
        public void Logoff()
        {
            try
            {
                // Logoff reads InstanceId and SessionInfo. If no login happened, SessionInfo is
                // null and the exception is only logged, so Logoff never throws to the caller.
                SessionInfo.SecurityInstanceId = InstanceId;
                SessionInfo.UserObjectId = Guid.Empty;
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserUnknown;

                // The facade was created for the logged-off user. Dropping it, as Login does, means
                // the next access resolves a new one bound to no user.
                CurrentUser = null;
                _dataFacade?.Dispose();
                _dataFacade = null;

                OnUserLoggedOff(new SessionInfoEventArgs(SessionInfo));
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
            }
        }

        /// <summary>
        /// Reinitializes the object.
        /// </summary>
        /// <exception cref="NotImplementedException"></exception>
        public void RecreateDatastore()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Saves an object synchronously.
        /// </summary>
        /// <param name="entity">The entity to save.</param>
        /// <exception cref="NotImplementedException"></exception>
        public void SaveEntity(IDataEntityBase entity)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Validates whether the user has access to data synchronously.
        /// </summary>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <returns>A value indicating whether they have access.</returns>
        public bool ValidateAccess(Guid referenceObjectId, AccessMode accessMode)
        {
            // With no logged-in user, access is always denied without touching the data facade.
            return CurrentUser != null && SecurityDataFacade.ValidateAccessForUser(CurrentUser.ObjectId, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Validates whether the user has access to data synchronously.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <returns>A value indicating whether they have access.</returns>
        public bool ValidateAccessForUser(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            return SecurityDataFacade.ValidateAccessForUser(userObjectId, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Validates a password synchronously
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="credential">The credential.</param>
        /// <returns>
        /// A value indicating whether the password was accepted or not.
        /// </returns>
        public bool ValidatePassword(IUser user, NetworkCredential credential)
        {
            // Only the concrete User type is accepted, because the stored hash is read from
            // User.Password.
            var realUser = user.ArgumentIsOfType<User>();

            try
            {
                using (var context = Scope.Resolve<IAuthenticationContext>(new TypedParameter(typeof(string), AuthenticationConnectionString)))
                {
                    // The salt comes from the separate authentication store, looked up by the
                    // user's ObjectId. The hash comes from the user record itself.
                    var authentication = context.AuthenticationsReadonly.FirstOrDefault(p => p.ObjectId == realUser.ObjectId);
                    // A missing authentication row is thrown as InvalidCredentialsException and
                    // caught below, so the caller only sees false.
                    if (authentication == null)
                    {
                        throw new InvalidCredentialsException(InvalidCredentialReason.Unknown);
                    }

                    return PasswordHashProvider.VerifyPassword(credential.SecurePassword,
                                                               new PasswordHashInfo { Hash = realUser.Password, Salt = authentication.HashValue });
                }
            }
            catch (InvalidCredentialsException)
            {
                // According to base specification only a boolean value is expected but no
                // exception. This may cause performance, also.
                return false;
            }
            catch (Exception ex)
            {
                // Any other failure, such as the authentication store being unreachable, is logged
                // and rethrown rather than treated as a wrong password.
                _logger.Error(ex, Resources.Error_AuthenticationContextFailed);
                throw;
            }
        }

        /// <summary>
        /// Validates a password synchronously
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="credential">The credential.</param>
        /// <param name="cancelLogin">The cancel login.</param>
        /// <returns>
        /// A value indicating whether the password was accepted or not.
        /// </returns>
        public bool ValidatePassword(IUser user, NetworkCredential credential, CancellationToken cancelLogin)
        {
            var realUser = user.ArgumentIsOfType<User>();

            try
            {
                using (var context = Scope.Resolve<IAuthenticationContext>(new TypedParameter(typeof(string), AuthenticationConnectionString)))
                {
                    var authentication = context.AuthenticationsReadonly.FirstOrDefault(p => p.ObjectId == realUser.ObjectId);
                    if (authentication == null)
                    {
                        throw new InvalidCredentialsException(InvalidCredentialReason.Unknown);
                    }

                    // Cancellation is checked only after the authentication row has been loaded.
                    // Hashing is skipped if the caller has given up.
                    if (cancelLogin.IsCancellationRequested)
                    {
                        return false;
                    }

                    return PasswordHashProvider.VerifyPassword(credential.SecurePassword,
                                                               new PasswordHashInfo { Hash = realUser.Password, Salt = authentication.HashValue });
                }
            }
            catch (InvalidCredentialsException)
            {
                // According to base specification only a boolean value is expected but no
                // exception. This may cause performance, also.
                return false;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.Error_AuthenticationContextFailed);
                throw;
            }
        }
        #endregion

        #region <<Framework compatibility methods (asynchronous)>>
        /// <summary>
        /// Changes the password asynchronously
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <param name="newPassword">The new password.</param>
        /// <param name="suspendValidation">if set to <c>true</c> [suspend validation].</param>
        /// <returns>Task.</returns>
        public async Task ChangePasswordAsync(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation = false)
        {
            await SecurityDataFacade.ChangePasswordAsync(user, oldPassword, newPassword, suspendValidation);
        }

        /// <summary>
        /// Gets the permission referred by the ID or name.
        /// </summary>
        /// <param name="objectIdOrName">The object id or name.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns></returns>
        /// <exception cref="ArgumentException"></exception>
        public async Task<IPermission> GetPermissionAsync(object objectIdOrName, bool fullGraph = true)
        {
            return objectIdOrName switch
                   {
                       Guid id => await SecurityDataFacade.GetPermissionAsync(id, fullGraph),
                       string name => await SecurityDataFacade.GetPermissionByNameAsync(name),
                       _ => throw new ArgumentException(objectIdOrName.GetType().Name + " cannot be parsed into a Guid or string"),
                   };
        }

        /// <summary>
        /// Gets the user referred by the ID or name.
        /// </summary>
        /// <param name="objectIdOrName">The object id or name.</param>
        /// <returns></returns>
        /// <exception cref="ArgumentException"></exception>
        public async Task<IUser> GetUserAsync(object objectIdOrName)
        {
            return objectIdOrName switch
                   {
                       Guid id => await SecurityDataFacade.GetUserAsync(id, true),
                       string name => await SecurityDataFacade.GetUserByNameAsync(name),
                       _ => throw new ArgumentException(objectIdOrName.GetType().Name + " cannot be parsed into a Guid or string"),
                   };
        }

        /// <summary>
        /// Gets the users by their ID.
        /// </summary>
        /// <param name="userIds">The user ids.</param>
        /// <returns></returns>
        public async Task<IEnumerable<IUser>> GetUsersByIdAsync(IEnumerable<Guid> userIds)
        {
            return await SecurityDataFacade.GetUsersByIdAsync(userIds);
        }

        /// <summary>
        /// Gets the permissions for a user.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <returns></returns>
        public async Task<IEnumerable<IPermission>> GetUserPermissionsAsync(Guid userObjectId)
        {
            return await SecurityDataFacade.GetEffectivePermissionsForUserAsync(userObjectId);
        }

        /// <summary>
        /// Gets the users for a permission.
        /// </summary>
        /// <param name="permissionObjectId">The permission object ID.</param>
        /// <param name="recursive">if set to <c>true</c>, recursive.</param>
        /// <returns></returns>
        /// <exception cref="NotImplementedException"></exception>
        public Task<IEnumerable<IUser>> GetUsersForPermissionAsync(Guid permissionObjectId, bool recursive = false)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Logins the user with the provided credential.
        /// </summary>
        /// <param name="credential">The user's credential.</param>
        /// <param name="options">The options.</param>
        /// <returns>ISessionInfo.</returns>
        public async Task<ISessionInfo> LoginAsync(NetworkCredential credential, ILoginOptions options = null)
        {
            return await LoginInternalAsync(credential, default);
        }

        /// <summary>
        /// Logins the user with the provided credential.
        /// </summary>
        /// <param name="credential">The user's credential.</param>
        /// <param name="cancelLogin">The cancel login.</param>
        /// <param name="options">The options.</param>
        /// <returns>ISessionInfo.</returns>
        /// <exception cref="Exception">Wrapper for occured exceptions.</exception>
        public async Task<ISessionInfo> LoginAsync(NetworkCredential credential, CancellationToken cancelLogin, ILoginOptions options = null)
        {
            try
            {
                return await LoginInternalAsync(credential, cancelLogin);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Logins the internal asynchronous.
        /// </summary>
        /// <param name="credential">The credential.</param>
        /// <param name="cancelLogin">The cancel login.</param>
        /// <returns>Task&lt;ISessionInfo&gt;.</returns>
        private async Task<ISessionInfo> LoginInternalAsync(NetworkCredential credential, CancellationToken cancelLogin)
        {
            SessionInfo = Scope.Resolve<ISessionInfo>();
            // Here the instance id is set before any check, so even denied sessions carry it. The
            // synchronous Login sets it only on success.
            SessionInfo.SecurityInstanceId = InstanceId;

            // Cancellation is checked before the user lookup, before and after password
            // validation, and before any state changes. A cancelled login therefore never sets
            // CurrentUser.
            if (cancelLogin.IsCancellationRequested)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.Cancelled;
                return SessionInfo;
            }

            var user = AllUsers.FirstOrDefault(p => p.Name == credential.UserName);

            if (user == null)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserUnknown;
                return SessionInfo;
            }

            if (user.IsLocked)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserLocked;
                return SessionInfo;
            }

            if (user.IsRetired)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.UserRetired;
                return SessionInfo;
            }

            if (cancelLogin.IsCancellationRequested)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.Cancelled;
                return SessionInfo;
            }

            // The result is checked again for cancellation afterwards. Validation may return false
            // because it was cancelled, and that must report Cancelled rather than
            // InvalidCredentials.
            var isValid = await ValidatePasswordAsync(user, credential, cancelLogin);

            if (cancelLogin.IsCancellationRequested)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.Cancelled;
                return SessionInfo;
            }

            if (!isValid)
            {
                SessionInfo.SecurityDenialReason = InvalidCredentialReason.InvalidCredentials;
                return SessionInfo;
            }

            CurrentUser = user;
            if (_dataFacade != null)
            {
                _dataFacade.UserObjectId = user.ObjectId;
            }

            SessionInfo.UserObjectId = user.ObjectId;
            SessionInfo.SecurityDenialReason = InvalidCredentialReason.None;

            // The facade is discarded after a successful login so the next access builds one
            // scoped to the new CurrentUser.
            _dataFacade?.Dispose();
            _dataFacade = null;

            // Handlers run on a thread-pool thread, and login completes only after they finish. An
            // exception in a handler comes out of LoginAsync after CurrentUser is already set.
            await OnUserLoggedInAsync(new SessionInfoEventArgs(SessionInfo));

            return SessionInfo;
        }

        /// <summary>
        /// Retires a user async.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <returns>Task&lt;System.Boolean&gt;.</returns>
        public async Task<bool> RetireUserAsync(Guid userObjectId)
        {
            var user = await SecurityDataFacade.FindAsync<IUser>(userObjectId);
            if (user == null)
            {
                return false;
            }

            // The user is flagged as retired, not deleted. Login then refuses it with UserRetired,
            // and AllActiveUsers excludes it.
            user.IsRetired = true;
            await SecurityDataFacade.SaveAsync(user);

            return true;
        }

        /// <summary>
        /// Saves an object asynchronously.
        /// </summary>
        /// <param name="entity">The entity to save.</param>
        /// <returns>Affected Rows.</returns>
        public async Task<int> SaveEntityAsync(IDataEntityBase entity)
        {
            await SecurityDataFacade.SaveAsync(entity);

            // Always reports one affected row, whatever the facade actually wrote.
            return 1;
        }

        /// <summary>
        /// Validates whether the user has access to data asynchronously.
        /// </summary>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <returns>A value indicating whether they have access.</returns>
        public async Task<bool> ValidateAccessAsync(Guid referenceObjectId, AccessMode accessMode)
        {
            if (CurrentUser == null)
            {
                return false;
            }

            return await SecurityDataFacade.ValidateAccessForUserAsync(CurrentUser.ObjectId, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Validates whether the user has access to data asynchronously.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <returns>A value indicating whether they have access.</returns>
        public async Task<bool> ValidateAccessForUserAsync(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode)
        {
            return await SecurityDataFacade.ValidateAccessForUserAsync(userObjectId, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Validates a password asynchronously
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="credential">The credential.</param>
        /// <param name="cancelLogin">The cancel login.</param>
        /// <returns>
        /// A value indicating whether the password was accepted or not.
        /// </returns>
        public async Task<bool> ValidatePasswordAsync(IUser user, NetworkCredential credential, CancellationToken cancelLogin)
        {
            var realUser = user.ArgumentIsOfType<User>();

            // Verification runs on a pool thread. The token passed to StartNew cancels only before
            // the work starts, and then the await throws instead of returning false.
            return await Task.Factory.StartNew(
                () =>
                {
                    try
                    {
                        // Each validation opens and disposes its own authentication context, which
                        // uses the authentication connection string rather than the main one.
                        using (var context = Scope.Resolve<IAuthenticationContext>(new TypedParameter(typeof(string), AuthenticationConnectionString)))
                        {
                            var authentication = context.AuthenticationsReadonly.FirstOrDefault(p => p.ObjectId == realUser.ObjectId);
                            if (authentication == null)
                            {
                                throw new InvalidCredentialsException(InvalidCredentialReason.Unknown);
                            }

                            if (cancelLogin.IsCancellationRequested)
                            {
                                return false;
                            }

                            return PasswordHashProvider.VerifyPassword(credential.SecurePassword,
                                                                       new PasswordHashInfo { Hash = realUser.Password, Salt = authentication.HashValue });
                        }
                    }
                    catch (InvalidCredentialsException)
                    {
                        // According to base specification only a boolean value is expected but no
                        // exception. This may cause performance, also.
                        return false;
                    }
                    catch (Exception ex)
                    {
                        _logger.Error(ex, Resources.Error_AuthenticationContextFailed);
                        throw;
                    }
                },
                cancelLogin);
        }

        /// <summary>
        /// Validates a user for a given permission.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <param name="name">The name.</param>
        /// <returns><c>true</c> if valid; otherwise <c>false</c>.</returns>
        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, string name)
        {
            try
            {
                return await SecurityDataFacade.ValidatePermissionForUserAsync(userObjectId, name);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Validates the permission for user asynchronously.
        /// </summary>
        /// <param name="userObjectId">The user object id.</param>
        /// <param name="permissionObjectId">The permission object id.</param>
        /// <returns>Task&lt;System.Boolean&gt;.</returns>
        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, Guid permissionObjectId)
        {
            try
            {
                return await SecurityDataFacade.ValidatePermissionForUserAsync(userObjectId, permissionObjectId);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }
        #endregion

        #region Implementation of IDisposable
        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting
        /// unmanaged resources.
        /// </summary>
        /// <filterpriority>2</filterpriority>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            // Dispose can be called more than once; only the first call releases the facade and
            // scope.
            if (_isDisposed)
            {
                return;
            }

            if (disposing)
            {
                _dataFacade?.Dispose();
                _dataFacade = null;

                _scope?.Dispose();
                _scope = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Performs the application-defined tasks associated with asynchronously freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <returns>ValueTask representing any asynchronous operation.</returns>
        public async ValueTask DisposeAsync()
        {
            await DisposeAsyncCore();

            // Dispose(false) only marks the instance disposed, because DisposeAsyncCore has
            // already released the facade and the scope.
            Dispose(false);

            GC.SuppressFinalize(this);
        }

        private async ValueTask DisposeAsyncCore()
        {
            if (_dataFacade != null)
            {
                // The facade is released before the scope that may have created it.
                await _dataFacade.DisposeAsync();
                _dataFacade = null;
            }

            if (_scope != null)
            {
                await _scope.DisposeAsync();
                _scope = null;
            }
        }
        #endregion

        #region Class logic

        /// <summary>
        /// Gets the session info of the user.
        /// </summary>
        /// <value>The session info.</value>
        public ISessionInfo SessionInfo { get; private set; }

        /// <summary>
        /// Registers the local cache.
        /// </summary>
        private void RegisterLocalCache()
        {
            // Registers only when the permission cache is missing, so several contexts sharing one
            // cache do not register it twice.
            if (!LocalCache.IsRegistered(typeof(IPermission2)))
            {
                RegisterPermissionsWithCache();
            }
        }

        /// <summary>
        /// Registers the permissions with cache.
        /// </summary>
        private void RegisterPermissionsWithCache()
        {
            var cacheDescriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(IPermission)));
            // The factory accepts a Guid or its string form. Any other key type maps to Guid.Empty
            // and is rejected, and a badly formed string makes Guid.Parse throw.
            cacheDescriptor.Creator = key =>
            {
                var id = key switch
                {
                    string str => Guid.Parse(str),
                    Guid guid => guid,
                    _ => Guid.Empty,
                };

                if (id == Guid.Empty)
                {
                    throw new ArgumentException("An empty Guid is NOT a valid key");
                }

                var permission = SecurityDataFacade.PermissionsReadonly.FirstOrDefault(p => p.ObjectId == id);
                if (permission != null)
                {
                    // The found permission is also put into the cache under its id. An id that is
                    // not found is not cached and yields null.
                    LocalCache.Put(permission, id);
                    LoggerExtensions.Logger(this).Debug("Added Permission '" + permission.DisplayName + "' collection to the cache.", id);

                    return permission;
                }

                _logger.Warn(string.Format("Permission with ID '{0}' not found", id));
                return null;
            };

            // Cached permissions expire after 300 seconds, so a changed permission can stay stale
            // for up to five minutes.
            cacheDescriptor.Lifetime = TimeSpan.FromSeconds(300);

            LocalCache.RegisterCache<IPermission2>(cacheDescriptor);
        }
        #endregion
    }
}
