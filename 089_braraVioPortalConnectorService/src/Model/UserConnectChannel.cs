/*
 * Implements the WCF service the portal calls to authenticate a web session, end one session or
 * every session of a domain, and check that the connector answers. Each operation opens an Autofac
 * lifetime scope on the service's container, resolves the connector pool and works on its pool
 * items and their ActiveAdapters dictionaries, keyed by web session ID. Authentication checks the
 * domain against the pool and the database against the local configuration before handing off to
 * the domain's pool item. Disconnects dispose session adapters, then queue a change notification
 * on a background task. Failures are logged and either turned into an InternalError result or
 * swallowed.
 */
using braraVio.DataConnect;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.PortalConnector.Service.Model;
using braraVio.Common.Extensions;
using braraVio.PortalConnector.Service.Data;
using braraVio.Web.Public;
using System;
using System.ServiceModel;
using System.Linq;
using System.Runtime.Serialization;
using Autofac;
using braraVio.DataConnect.Model;
using System.Threading.Tasks;

namespace braraVio.PortalConnector.Service.Model
{
    /// <summary>
    /// The known-type attributes let the serializer send the result interface, its class and both
    /// enums back to the portal.
    /// </summary>
    [ServiceContract]
    [CallbackBehavior(ConcurrencyMode = ConcurrencyMode.Reentrant)]
    [ServiceKnownType(typeof(IUserConnectResult))]
    [ServiceKnownType(typeof(UserConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    [ServiceKnownType(typeof(ServiceConnectResult))]
    [KnownType(typeof(IUserConnectResult))]
    [KnownType(typeof(UserConnectResult))]
    [KnownType(typeof(ServiceConnectErrorCode))]
    [KnownType(typeof(ServiceConnectResult))]
    public class UserConnectChannel : IUserConnectChannel
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(UserConnectChannel));

        /// <summary>
        /// Two-way, so the portal waits for the returned result.
        /// </summary>
        [OperationContract(IsOneWay = false)]
        public IUserConnectResult AuthenticateUser(
            Guid webSessionId,
            string domain,
            string database,
            string user,
            string password,
            string licenseType)
        {
            // Any exception, whether from resolving, the database or the provider, lands in the
            // catch below and yields the same InternalError/AuthTimeout result.
            try
            {
                using (var lifeTimeScope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    var pool = lifeTimeScope.Resolve<IConnectorProviderPool>();
                    // A missing pool is reported with the same reason code that the catch block
                    // uses.
                    if (pool == null)
                    {
                        // The constructor receives default values; the initializer then sets the
                        // result and reason actually returned.
                        return new UserConnectResult(default(ServiceConnectResult), default(ServiceConnectErrorCode))
                        {
                            ResultValue = ServiceConnectResult.InternalError,
                            ReasonCode = ServiceConnectErrorCode.AuthTimeout
                        };
                    }

                    //Check domain after obtaining the connector pool to get a possibly more up-to-date port list.
                    if (!pool.ContainsDomain(domain))
                    {
                        return new UserConnectResult(default(ServiceConnectResult), default(ServiceConnectErrorCode))
                        {
                            ResultValue = ServiceConnectResult.InternalError,
                            ReasonCode = ServiceConnectErrorCode.UnknownDomain
                        };
                    }

                    //Check port
                    using (var ctx = new ConnectorDataContext())
                    {
                        // Exact name match on the configured instances; the context is disposed
                        // before authentication starts.
                        var localdb = ctx.OdbInstances.FirstOrDefault(p => p.Name == database); //Database must already be contained by configuration.
                        // Both an unknown and a disabled database give the InactiveODB reason.
                        if (localdb == null || localdb.IsDisabled)
                        {
                            return new UserConnectResult(default(ServiceConnectResult), default(ServiceConnectErrorCode))
                            {
                                ResultValue = ServiceConnectResult.InternalError,
                                ReasonCode = ServiceConnectErrorCode.InactiveODB
                            };
                        }
                    }

                    // The pool item's Authenticate result goes back to the portal unchanged.
                    var prov = pool.Get(domain);
                    return prov.Authenticate(webSessionId, database, user, password, licenseType);
                }
            }
            catch (Exception e)
            {
                // The password is left out of the log entry; the session ID is written without
                // braces.
                _logger.Error(e, "FAILED authentication: id={0}|domain={1}|database={2}|user={3}|lic={4}", webSessionId.ToStringWithoutBraces(),
                    domain, database, user, licenseType);
                return new UserConnectResult(default(ServiceConnectResult), default(ServiceConnectErrorCode))
                {
                    ResultValue = ServiceConnectResult.InternalError,
                    ReasonCode = ServiceConnectErrorCode.AuthTimeout
                };
            }
        }

        /// <summary>
        /// This starts a OneWay call to the user connector, which means that the service will never call back.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        public void Disconnect(Guid webSessionId)
        {
            // One-way, so failures can only be logged, never reported to the caller.
            try
            {
                using (var lifeTimeScope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    var pool = lifeTimeScope.Resolve<IConnectorProviderPool>();
                    if (pool == null)
                        return;

                    // The caller passes only a session ID, so every registered domain is searched
                    // for the pool item whose adapters include that key.
                    var connector = pool.RegisteredDomains.FirstOrDefault(d => d.ActiveAdapters.Any(a => a.Key == webSessionId));
                    if (connector == null)
                    {
                        // An unknown session ends the call after a warning, with no answer to the
                        // portal.
                        _logger.Warn("SECURITY: An attempt was made by the portal to Disconnect an unknown session: {0}!", webSessionId);
                        return; //avoid possible information leak
                    }

                    // The adapter is read before removal so it can still be disposed once the pool
                    // no longer refers to it.
                    var disconnect = connector.ActiveAdapters[webSessionId];
                    connector.ActiveAdapters.Remove(webSessionId);

                    // The property names are sent as one comma-joined string,
                    // "IsPortalConnected,PoolInfo".
                    Task.Factory.StartNew(() =>
                    {
                        //Don't use a LifetimeScope here: The scheduler may have been disposed already.
                        PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged(
                            nameof(PortalConnectorService.IsPortalConnected) + "," +
                            "PoolInfo");
                    });

                    // Disposing releases the remote data provider and closes the portal connector
                    // channel, aborting it if it is faulted or closing fails.
                    disconnect.Dispose();
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED disconnecting: id={0}", webSessionId.ToStringWithoutBraces());
            }
        }

        /// <summary>
        /// Tells the connector, to close all web sessions to the specified data source.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        public void DisconnectAll(string domain)
        {
            // An unknown domain or missing pool returns silently; exceptions are only logged.
            try
            {
                using (var lifeTimeScope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    var pool = lifeTimeScope.Resolve<IConnectorProviderPool>();
                    if (pool == null)
                        return;

                    if (!pool.ContainsDomain(domain))
                        return;

                    var connector = pool.Get(domain);
                    // Every session adapter of the domain is disposed first, then the dictionary
                    // is emptied so none stays reachable.
                    connector.ActiveAdapters.ForEach(a => a.Value.Dispose());
                    connector.ActiveAdapters.Clear();

                    // Sends the same comma-joined notification as Disconnect.
                    Task.Factory.StartNew(() =>
                    {
                        //Don't use a LifetimeScope here: The scheduler may have been disposed already.
                        PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged(
                            nameof(PortalConnectorService.IsPortalConnected) + "," +
                            "PoolInfo");
                    });
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED disconnecting all from domain {0}", domain);
            }
        }

        /// <summary>
        /// Tells the caller that this service is still alive.
        /// </summary>
        [OperationContract(IsOneWay = false)]
        public bool IsAlive()
        {
            // Always true; getting an answer at all shows the service is reachable.
            return true;
        }
    }
}
