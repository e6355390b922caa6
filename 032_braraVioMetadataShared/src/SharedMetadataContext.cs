/*
 * Manages one metadata database connection. It owns an Autofac lifetime scope, resolves two
 * shared-metadata facades from it, caches a few database settings, and runs login and logoff
 * through the registered security context. The scope is created on first use and announced through
 * ScopeChanging and ScopeChanged. The read-only facade is resolved with the connection string
 * alone, and the other facade with the connection string and the current user's id. Settings are
 * read through the read-only facade and saved through the user-bound one. ConnectionString must be
 * set before any scope-backed member is touched, because each facade captures it when first
 * resolved.
 */
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Common;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Metadata.Contracts.Diagnostics;
using braraVio.Security.Contracts;
using braraVio.Common.ComponentModel;
using TB.ComponentModel;
using System;
using System.Globalization;
using System.Net;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace braraVio.Metadata.Shared
{
    public class SharedMetadataContext : ISharedMetadataContext
    {
        #region fields

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(SharedMetadataContext));

        /// <summary>
        /// Cached setting values. Null means not yet read, and ClearCaches resets them to null.
        /// </summary>
        private int? _cacheExpiration;
        private int? _concurrencyRetries;
        private PolicyRestrictionLevel? _defaultPolicyRestriction;
        private CultureInfo _fallbackCulture;
        private bool _isDisposed;
        /// <summary>
        /// Each facade is resolved once from the scope and then kept. Logoff drops only
        /// _sharedMetadataFacade.
        /// </summary>
        private ISharedMetadataFacade _readonlyFacade;
        private ILifetimeScope _scope;
        private ISharedMetadataFacade _sharedMetadataFacade;
        private ISharedSecurityContext _securityInstance;

        #endregion fields

        #region events

        public event EventHandler<ScopeEventArgs> ScopeChanged
        {
            add { _scopeChanged += value; }
            remove { _scopeChanged -= value; }
        }

        public event EventHandler<ScopeEventArgs> ScopeChanging
        {
            add { _scopeChanging += value; }
            remove { _scopeChanging -= value; }
        }

        private EventHandler<ScopeEventArgs> _scopeChanged;
        private EventHandler<ScopeEventArgs> _scopeChanging;

        /// <summary>
        /// Raised with the new scope after it is assigned or created, and with null when disposal
        /// releases it.
        /// </summary>
        protected void OnScopeChanged(ILifetimeScope newScope)
        {
            _scopeChanged?.Invoke(this, new ScopeEventArgs(newScope));
        }

        /// <summary>
        /// Carries the scope about to be replaced. This is null when the Scope getter creates the
        /// first one.
        /// </summary>
        protected void OnScopeChanging()
        {
            _scopeChanging?.Invoke(this, new ScopeEventArgs(_scope));
        }

        #endregion

        #region properties

        public int CacheExpiration
        {
            get
            {
                if (!_cacheExpiration.HasValue)
                {
                    var value = ReadonlyFacade.GetPropertyValue(InstanceId, "Database.Settings.CacheExpiration");
                    // Missing settings default to 5000. The cached value is read again only after
                    // ClearCaches, or replaced by the setter.
                    _cacheExpiration = value?.To<int>() ?? 5000;
                }

                return _cacheExpiration.Value;
            }

            set
            {
                _cacheExpiration = value;
                SharedMetadataFacade.SaveProperty(InstanceId, "Database.Settings.CacheExpiration", value);
            }
        }
        /// <summary>
        /// Cached the same way as CacheExpiration, defaulting to 3 when the stored setting is
        /// absent.
        /// </summary>
        public int ConcurrencyRetries
        {
            get
            {
                if (!_concurrencyRetries.HasValue)
                {
                    var value = ReadonlyFacade.GetPropertyValue(InstanceId, "Database.Settings.ConcurrencyRetries");
                    _concurrencyRetries = value?.To<int>() ?? 3;
                }

                return _concurrencyRetries.Value;
            }

            set
            {
                _concurrencyRetries = value;
                SharedMetadataFacade.SaveProperty(InstanceId, "Database.Settings.ConcurrencyRetries", value);
            }
        }

        public string ConnectionString { get; set; }

        public PolicyRestrictionLevel DefaultPolicyRestriction
        {
            get
            {
                if (!_defaultPolicyRestriction.HasValue)
                {
                    var value = ReadonlyFacade.GetPropertyValue(InstanceId,
                        "Database.Settings.PolicyRestrictionLevel");
                    // Defaults to Off when absent. There is no setter, so the value stays cached
                    // until ClearCaches.
                    _defaultPolicyRestriction = value?.To<PolicyRestrictionLevel>() ?? PolicyRestrictionLevel.Off;
                }

                return _defaultPolicyRestriction.Value;
            }
        }

        /// <summary>
        /// Captures the UI culture of the thread that first reads it. Later culture changes do not
        /// alter the cached value.
        /// </summary>
        public CultureInfo FallbackCulture => _fallbackCulture ?? (_fallbackCulture = CultureInfo.CurrentUICulture);

        /// <summary>
        /// Comes from the read-only facade. Reading it, or any setting keyed by it, therefore
        /// creates the scope and resolves that facade on first use.
        /// </summary>
        public Guid InstanceId
        {
            get { return ReadonlyFacade.InstanceId; }
        }

        public IEnumerable<IAccessVector> ReferencingAccessors
        {
            get { return ReadonlyFacade.ReferencingAccessors; }
        }

        public string ModuleName { get; set; }

        /// <summary>
        /// Uses the runtime type name, so a subclass reports its own name in the configuration
        /// element and in the scope tag.
        /// </summary>
        public string Provider
        {
            get { return GetType().Name; }
        }

        /// <summary>
        /// Looked up from ComponentFactory on each access until an ISecurityContext is registered,
        /// because a null result is not stored. Once found, it is kept.
        /// </summary>
        public virtual ISharedSecurityContext SecurityInstance
        {
            get
            {
                return _securityInstance ??
                       (_securityInstance = ComponentFactory.HasService<ISecurityContext>()
                           ? ComponentFactory.GetService<ISecurityContext>()
                           : null);
            }

            set { _securityInstance = value; }
        }

        public ISharedMetadataFacade SharedMetadataFacade
        {
            get
            {
                // The user id is taken at resolve time. The facade stays bound to that user until
                // Logoff disposes it, and the next access then resolves a new one.
                return _sharedMetadataFacade ?? (_sharedMetadataFacade = Scope.Resolve<ISharedMetadataFacade>(
                           new TypedParameter(typeof(string), ConnectionString),
                           new TypedParameter(typeof(Guid),
                               SecurityInstance?.CurrentUser.ObjectId)));
            }
        }



        public string Title
        {
            // Falls back to the instance id without braces when no title is stored. That fallback
            // is never written back.
            get { return ReadonlyFacade.GetPropertyValue(InstanceId, "Database.Settings.Title") ?? InstanceId.ToStringWithoutBraces(); }
            set
            {
                SharedMetadataFacade.SaveProperty(InstanceId, "Database.Settings.Title", value);
            }
        }

        #endregion properties

        #region ctor

        public SharedMetadataContext(string connectionString)
        {
            ConnectionString = connectionString;
        }

        #endregion ctor

        #region methods

        /// <summary>
        /// Drops the cached settings, so the next read takes them from the database again.
        /// </summary>
        public virtual void ClearCaches()
        {
            _cacheExpiration = null;
            _concurrencyRetries = null;
            _defaultPolicyRestriction = null;
        }

        /// <summary>
        /// Gives this context as its configuration element (<c>&lt;metadataContext provider= connectionString=/&gt;</c>).
        /// </summary>
        public virtual XElement CreateContextElement()
        {
            return new XElement("metadataContext",
                new XAttribute("provider", Provider),
                new XAttribute("connectionString", ConnectionString ?? string.Empty));
        }

        /// <summary>
        /// Returns this context on success. A second login by the user already logged in throws
        /// DuplicateLoginException. A different user being logged in is logged off before the
        /// supplied credentials are checked.
        /// </summary>
        public virtual ISharedMetadataContext Login(NetworkCredential credential, ILoginOptions loginOptions)
        {
            try
            {
                // Without a security context no login is possible, and this is reported as
                // OrgInitializationException.
                if (SecurityInstance == null) throw new OrgInitializationException();
                if (SecurityInstance.CurrentUser != null)
                {
                    if (SecurityInstance.CurrentUser.Name == credential.UserName)
                        throw new DuplicateLoginException();

                    Logoff();
                }

                SecurityInstance.Login(credential, loginOptions);

                if (SecurityInstance.SessionInfo.SecurityDenialReason == InvalidCredentialReason.Valid)
                {
                    SecurityInstance.SessionInfo.MetadataIntanceId = InstanceId;
                    return this;
                }

                // A failed first attempt is retried once after a 100 ms pause. Only the second
                // result decides which exception is thrown.
                Thread.Sleep(100);
                SecurityInstance.Login(credential, loginOptions);

                if (SecurityInstance.SessionInfo.SecurityDenialReason == InvalidCredentialReason.Valid)
                {
                    SecurityInstance.SessionInfo.MetadataIntanceId = InstanceId;
                    return this;
                }

                // A user with no membership assignment maps to OrgInitializationException. Any
                // other denial reason becomes UnauthorizedAccessException.
                if (SecurityInstance.SessionInfo.SecurityDenialReason ==
                    InvalidCredentialReason.NoMembershipAssignment)
                    throw new OrgInitializationException();

                throw new UnauthorizedAccessException();
            }
            catch (DuplicateLoginException exDup)
            {
                _logger.Warn(exDup, Resources.Warn_LoginFailed);
                throw;
            }
            catch (UnauthorizedAccessException exNI)
            {
                _logger.Warn(exNI, Resources.Warn_LoginFailed);
                throw;
            }
            catch (Exception ex)
            {
                // Anything not caught above is logged as an error, including
                // OrgInitializationException and exceptions from the security context. Every
                // branch rethrows with the original stack.
                _logger.Error(ex);
                throw;
            }
        }

        public void Logoff()
        {
            if (SecurityInstance != null)
                SecurityInstance.Logoff();

            // The user-bound facade is disposed and cleared, so the next access resolves one for
            // the new user. The read-only facade and the scope are kept.
            _sharedMetadataFacade?.Dispose();
            _sharedMetadataFacade = null;
        }

        #endregion methods

        #region dispose

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag turns repeated calls into no-ops. With disposing false, only the flag is
            // set and the scope is left alone.
            if (_isDisposed) return;
            if (disposing)
            {
                _scope?.Dispose();
                _scope = null;
                OnScopeChanged(null);
            }

            _isDisposed = true;
        }

        public async ValueTask DisposeAsync()
        {
            await DisposeAsyncCore();

            // DisposeAsyncCore has already set _isDisposed, so this call returns without doing
            // anything more.
            Dispose(false);
            GC.SuppressFinalize(this);
        }

        public async ValueTask DisposeAsyncCore()
        {
            if (_isDisposed) return;

            if (_scope != null)
            {
                await _scope.DisposeAsync();
                _scope = null;
                OnScopeChanged(null);
            }

            _isDisposed = true;
        }

        #endregion dispose

        protected ISharedMetadataFacade ReadonlyFacade
        {
            get
            {
                return _readonlyFacade ??
                       (_readonlyFacade = Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string),
                           ConnectionString)));
            }
        }

        public ILifetimeScope Scope
        {
            get
            {
                // Created lazily as a child of ComponentFactory.CurrentScope, tagged with
                // Provider. Dispose later disposes whichever scope is held at that time, including
                // one assigned through the setter.
                if (_scope != null) return _scope;

                OnScopeChanging();
                _scope = ComponentFactory.CurrentScope.BeginLifetimeScope(Provider);
                OnScopeChanged(_scope);
                return _scope;
            }

            set
            {
                // Raises both events even when the same scope is assigned again. Facades already
                // resolved from an earlier scope stay cached.
                OnScopeChanging();
                _scope = value;
                OnScopeChanged(_scope);
            }
        }
    }
}
