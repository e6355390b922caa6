/*
 * Holds one user's web session: who the user is, the session culture, the provider adapter, and a
 * per-session cache of validators keyed by model type name. CreateAdapter resolves the adapter
 * from the Autofac scope and passes in this session's id. The validator lookups wait for that
 * adapter, then either return a cached validator narrowed to the requested fields or ask the
 * provider for one and cache it. EndSession raises SessionTerminating and then, from a finally
 * block, sets State and raises SessionTerminated. Dispose runs EndSession once and then releases
 * the adapter. Most members refresh LastAccess.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data.Entity;
using System.Data.Entity.Migrations;
using System.Diagnostics;
using System.Globalization;
using Autofac;
using log4net;
using braraVio.Common.Cache;
using braraVio.Common.Cache.Diagnostics;
using braraVio.Common.Configuration;
using braraVio.OrgDataFacade.Public.Model.Validation;
using braraVio.Web.Configuration;
using braraVio.Web.ComponentModel;
using braraVio.Web.Public;
using braraVio.OrgDataFacade.Public.Model;
using System.Threading.Tasks;

namespace braraVio.Web.Data {
    using System.Linq.Expressions;
    using System.Threading;
    using System.Web;
    using System.Web.Mvc;
    using braraVio.Common.Diagnostics;
    using braraVio.OrgDataFacade.Public.Notification;
    using braraVio.Web.Models;
    using ComponentModel;
    using Web.Public;

    public sealed class BraraVioWebSession : IBraraVioWebSession, IDisposable {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(BraraVioWebSession));
        private event EventHandler<WebSessionEventArgs> _sessionTerminated;
        public event EventHandler<WebSessionEventArgs> SessionTerminated {
            add => _sessionTerminated += value;
            remove => _sessionTerminated -= value;
        }

        /// <summary>
        /// The sender is this session. Nothing happens when no handler is attached. EndSession
        /// raises this from its finally block, so it fires even when closing fails.
        /// </summary>
        public void OnSessionTerminated(WebSessionEventArgs args) {
            _sessionTerminated?.Invoke(this, args);
        }

        private event EventHandler<WebSessionEventArgs> _sessionTerminating;
        public event EventHandler<WebSessionEventArgs> SessionTerminating {
            add => _sessionTerminating += value;
            remove => _sessionTerminating -= value;
        }

        public void OnSessionTerminating(WebSessionEventArgs args) {
            _sessionTerminating?.Invoke(this, args);
        }

        public string AuthenticationHash { get; set; }
        public DateTime CreatedOn { get; }

        /// <summary>
        /// An empty or null CurrentCultureName falls back to "de-DE". For example, "fr-FR" gives
        /// that culture, while "" gives German (Germany). An unknown name makes GetCultureInfo
        /// throw CultureNotFoundException.
        /// </summary>
        public CultureInfo CurrentCulture
            => CultureInfo.GetCultureInfo(string.IsNullOrEmpty(CurrentCultureName) ? "de-DE" : CurrentCultureName);

        public string CurrentCultureName { get; set; }

        public IProviderPoolItem DomainInstance { get; set; }

        public DateTime LastAccess { get; set; }

        public string LicenseType { get; set; }

        public IProviderAdapter ProviderAdapter { get; set; }

        public string RequestedProvider { get; set; }

        public ILifetimeScope Scope { get; }

        private bool _isDisposed;
        private Guid _sessionId;

        /// <summary>
        /// The Guid is created on first read and stays fixed after that. CreateAdapter reads it, so
        /// the adapter and the session share one id.
        /// </summary>
        public Guid SessionId {
            get {
                if (_sessionId == Guid.Empty) {
                    _sessionId = Guid.NewGuid();
                }
                return _sessionId;
            }
        }

        public WebSessionState State { get; set; }

        public IUserAgentModel UserAgentCapabilities { get; set; }

        public string UserHostAddress { get; set; }

        public string Username { get; set; }

        /// <summary>
        /// Keyed by typeof(T).Name, the simple type name without its namespace, so two types with
        /// the same name share one entry.
        /// </summary>
        private readonly IDictionary<string, IOrgDataTypeValidator> _modelValidators = new ConcurrentDictionary<string, IOrgDataTypeValidator>();
        /// <summary>
        /// Each read refreshes LastAccess, so validator lookups count as session activity.
        /// </summary>
        public IDictionary<string, IOrgDataTypeValidator> ModelValidators {
            get {
                LastAccess = DateTime.UtcNow;
                return _modelValidators;
            }
        }

        /// <summary>
        /// Replaces ProviderAdapter with whatever Scope resolves for the named parameters
        /// "webSessionId" and "scope".
        /// </summary>
        public IProviderAdapter CreateAdapter() {
            LastAccess = DateTime.UtcNow;
            ProviderAdapter = Scope.Resolve<IProviderAdapter>(
                new NamedParameter("webSessionId", SessionId),
                new NamedParameter("scope", Scope));
            // Culture and host address are copied only at creation. Changing CurrentCultureName
            // later does not reach an adapter that already exists.
            ProviderAdapter.CurrentCultureName = CurrentCultureName;
            ProviderAdapter.HostAddress = UserHostAddress;

            return ProviderAdapter;
        }

        public void EndSession(WebSessionState newState) {
            _logger.Debug("Terminating session {0} [newState={0}]", newState.ToString());

            LastAccess = DateTime.UtcNow;
            // The old state is captured before anything changes, so both events report the same
            // old and new pair.
            var oldState = State;

            try {
                OnSessionTerminating(new WebSessionEventArgs {NewState = newState, OldState = oldState});

                // Returning here still runs the finally block, so State is set and
                // SessionTerminated fires even when there is no adapter. An exception thrown by a
                // SessionTerminating handler is logged and not rethrown.
                if (ProviderAdapter == null) {
                    _logger.Warn("Attempt to close a session without a ProviderAdapter!");
                    return;
                }
                if (ProviderAdapter.Provider == null) {
                    _logger.Warn("Attempt to close a session without a Provider!");
                }
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED closing the session '{0}'!", SessionId);
            } finally {
                State = newState;
                OnSessionTerminated(new WebSessionEventArgs {NewState = newState, OldState = oldState});
            }
        }

        /// <summary>
        /// Waits up to 3000 ms on a thread-pool task for ProviderAdapter to be set. It then carries
        /// on whether or not the adapter appeared. Unlike GetValidators, it does not read the
        /// configured timeout.
        /// </summary>
        public async Task<IOrgDataTypeValidator> GetValidatorsAsync<T>(IEnumerable<string> fieldnames) where T : IOrgDataIdentification {
            LastAccess = DateTime.UtcNow;
            await Task.Factory.StartNew(() => SpinWait.SpinUntil(() => ProviderAdapter != null, 3000));

            try {
                var name = typeof(T).Name;

                // On a cache hit, the cached validator is narrowed to the requested field names
                // rather than returned whole.
                if (ModelValidators.ContainsKey(name)) {
                    _logger.Debug("Validator for table '{0}' found in ModelValidators.", name);
                    return ModelValidators[name].GetRequiredValidators<T>(fieldnames);
                }

                // Only a non-null provider validator is cached. When the provider returns null,
                // the validator registered with the MVC DependencyResolver is returned instead and
                // nothing is stored.
                var validator = await Task.Factory.StartNew(() => {
                    var l_Validator = ProviderAdapter.Provider.GetValidator<T>(fieldnames, CurrentCulture);
                    if (l_Validator != null) {
                        ModelValidators[typeof(T).Name] = l_Validator;
                    }
                    return l_Validator ?? DependencyResolver.Current.GetService<IOrgDataTypeValidator>();
                });

                return validator;
            } catch (TimeoutException ex) {
                _logger.Error(ex, "TIMEOUT retrieving validators for type '{0}'!", typeof(T).FullName);
                throw;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving validators for type '{0}'!", typeof(T).FullName);
                throw;
            }
        }

        /// <summary>
        /// A synchronous version of GetValidatorsAsync that blocks the calling thread while it
        /// waits.
        /// </summary>
        public IOrgDataTypeValidator GetValidators<T>(IEnumerable<string> fieldnames) where T : IOrgDataIdentification {
            LastAccess = DateTime.UtcNow;

            int timeout = 3000;
            // Needs a live HttpContext, so this must run on a request thread. Without the
            // braraVioWeb section the wait is 3000 ms.
            var config = HttpContext.Current.GetSection("braraVioWeb") as WebConfigurationSectionHandler;

            if (config != null) {
                timeout = config.WebSession.WaitForProviderTimeout;
            }

            // The wait is skipped when an adapter already exists. After waiting, a still-missing
            // adapter raises InvalidOperationException rather than falling through.
            if (ProviderAdapter == null) {
                SpinWait.SpinUntil(() => ProviderAdapter != null, timeout);
            }

            if (ProviderAdapter == null) {
                throw new InvalidOperationException("No data provider found!");
            }

            try {
                var name = typeof(T).Name;

                if (ModelValidators.ContainsKey(name)) {
                    _logger.Debug("Validator for table '{0}' found in ModelValidators.", name);
                    return ModelValidators[name].GetRequiredValidators<T>(fieldnames);
                }

                // If ProviderAdapter.Provider is null, the exception that follows is logged by the
                // general catch and rethrown.
                var validator = ProviderAdapter.Provider.GetValidator<T>(fieldnames, CurrentCulture);
                if (validator != null) {
                    ModelValidators[typeof(T).Name] = validator;
                }

                return validator ?? DependencyResolver.Current.GetService<IOrgDataTypeValidator>();
            } catch (TimeoutException ex) {
                _logger.Error(ex, "TIMEOUT retrieving validators for type '{0}'!", typeof(T).FullName);
                throw;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving validators for type '{0}'!", typeof(T).FullName);
                throw;
            }
        }

        /// <summary>
        /// Static: it reads the session from the cache resolved from the global container, not from
        /// this instance.
        /// </summary>
        public static WebSessionState GetState(Guid webSessionId) {
            try {
                // A missing cache or missing session raises BraraVioCacheException; both are
                // logged and rethrown.
                var cache = ComponentModel.IoCConfig.Container.Resolve<IBraraVioCache>();

                if (cache == null) {
                    throw new BraraVioCacheException("FAILED! Cache does not exist!");
                }

                var webSession = cache.Get<IBraraVioWebSession>(webSessionId);

                if (webSession == null) {
                    throw new BraraVioCacheException($"FAILED! Item '{webSessionId}' does not exist in  cache!");
                }

                return webSession.State;
            } catch (Exception ex) {
                _logger.Error(ex, "FAILED retrieving the state for webSession '{0}'!", webSessionId);
                throw;
            }
        }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The _isDisposed guard makes repeat calls no-ops. With disposing true, the session is
        /// ended as Terminated, which raises both events, before the adapter is disposed and
        /// cleared. With false, only the flag is set.
        /// </summary>
        public void Dispose(bool disposing) {
            if (_isDisposed) {
                return;
            }

            _logger.Debug("Closing BraraVioWebSession in domain '{0}' with ID '{1}'.", DomainInstance.Domain, SessionId);

            if (disposing) {
                EndSession(WebSessionState.Terminated);

                ProviderAdapter?.Dispose();
                ProviderAdapter = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// CreatedOn and LastAccess both start at construction time in UTC. The scope is fixed for
        /// the life of the session and is used by CreateAdapter.
        /// </summary>
        public BraraVioWebSession(ILifetimeScope scope) {
            CreatedOn = DateTime.UtcNow;
            LastAccess = DateTime.UtcNow;

            Scope = scope;
        }
    }

    /// <summary>
    /// Carries the state before and after the change; EndSession fills both for each of its events.
    /// </summary>
    public class WebSessionEventArgs : EventArgs {
        public WebSessionState NewState { get; set; }
        public WebSessionState OldState { get; set; }
    }
}
