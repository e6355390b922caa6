/*
 * Keeps one client channel to the portal alive and uses it for the session: it opens the channel,
 * authenticates, registers and unregisters domains, disconnects, and watches the session with a
 * heartbeat. The channel is created on first use through CurrentChannel and cached in
 * _currentChannel until ClearServiceChannel drops it. Session data such as connector id, customer
 * id, token, domains and capabilities lives on the PortalConnectorService resolved in the
 * constructor, where the heartbeat and reconnect paths read it back. A successful Authenticate
 * starts the one-shot heartbeat timer; channel faults and failed opens go through ResetConnection,
 * which stops the heartbeat and arms a second one-shot timer that clears, reopens and, with
 * auto-connect, re-authenticates. Most public operations bracket their work with
 * SuspendAndCollectNotifications and a matching ResumeSuspendedNotifications in a finally block.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Security;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.ServiceModel.ComponentModel;
using braraVio.DataConnect;
using braraVio.DataConnect.Model;
using braraVio.PortalConnector.Service.Data;
using braraVio.PortalConnector.Service.Model;
using braraVio.Web.Public;

namespace braraVio.PortalConnector.Service
{
    /// <summary>
    /// Two timers drive background work here, the heartbeat and the delayed reset, so these methods
    /// can run on timer threads at the same time as caller threads.
    /// </summary>
    public sealed class PortalCommunicator : HeartbeatObservableBase, IDisposable
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof (PortalCommunicator));

        /// <summary>
        /// One-shot heartbeat timer, created disabled; it fires again only because
        /// HeartbeatCallback or ResumeHeartbeat re-arms it with an infinite period.
        /// </summary>
        private readonly Timer _heartbeatTimer;
        /// <summary>
        /// Makes Dispose idempotent; set after the first call whether or not clearing the channel
        /// succeeded.
        /// </summary>
        private bool _isDisposed;
        /// <summary>
        /// Resolved once in the constructor and read by every later path, including timer
        /// callbacks, for ConnectorId, CustomerId, AuthenticationToken, HeartbeatInterval, Domains
        /// and capabilities.
        /// </summary>
        private readonly PortalConnectorService _localService;
        /// <summary>
        /// Guards _heartbeatActive together with every Change on _heartbeatTimer, so a suspend
        /// cannot interleave with a callback's re-arm.
        /// </summary>
        private readonly object _synclock = new object();
        /// <summary>
        /// One-shot timer, created disabled, armed only by ResetConnection; its callback
        /// ResetConnectionInternal performs the actual reconnect.
        /// </summary>
        private readonly Timer _resetTimer;
        /// <summary>
        /// True between ResumeHeartbeat and SuspendHeartbeat; HeartbeatCallback re-arms the timer
        /// only while this is set, so a suspend during a running callback ends the heartbeat.
        /// </summary>
        private bool _heartbeatActive;

        /// <summary>
        /// Backing delegate for ConnectionFaulted, raised from OnServiceChannelFaulted after the
        /// channel has been cleared.
        /// </summary>
        private event EventHandler _connectionFaulted;

        public event EventHandler ConnectionFaulted
        {
            add { _connectionFaulted += value; }
            remove { _connectionFaulted -= value; }
        }

        /// <summary>
        /// Backing delegate for ConnectionOpened, raised only by Open after the channel opened
        /// within its timeout.
        /// </summary>
        private event EventHandler _connectionOpened;

        public event EventHandler ConnectionOpened
        {
            add { _connectionOpened += value; }
            remove { _connectionOpened -= value; }
        }

        private void OnConnectionFaulted()
        {
            // The delegate is copied to a local first so an unsubscribe on another thread between
            // the null check and the call cannot leave a null to invoke.
            var handler = _connectionFaulted;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        private void OnConnectionOpened()
        {
            var handler = _connectionOpened;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        /// <summary>
        /// Cached channel; null means the next CurrentChannel read creates a fresh one. Set to null
        /// by ClearServiceChannel and by the background task in Disconnect.
        /// </summary>
        private IPortalConnector _currentChannel;

        /// <summary>
        /// Lazily resolves the channel and attaches the Closed, Faulted and Opened handlers exactly
        /// once per created channel, because later reads return the cached instance. The cast to
        /// IClientChannel throws if the resolved object is not one.
        /// </summary>
        public IPortalConnector CurrentChannel
        {
            get
            {
                if (_currentChannel != null) return _currentChannel;
                _currentChannel = PortalConnectorService.IoCContainer.Resolve<IPortalConnector>();
                var channel = ((IClientChannel) _currentChannel);
                channel.Closed += OnServiceChannelClosed;
                channel.Faulted += OnServiceChannelFaulted;
                channel.Opened += OnServiceChannelOpened;
                return _currentChannel;
            }
        }

        /// <summary>
        /// Returns true only when the channel ends up Opened: not a communication object gives
        /// false, already Opened gives true, otherwise Open is called unless one is already in
        /// progress, then up to 200 ms are spent spinning for the Opened state. Exceptions from
        /// Open, such as opening a faulted or closed object, reach the caller.
        /// </summary>
        private static bool VerifyChannelOpen(IPortalConnector connector)
        {
            var channel = connector as ICommunicationObject;
            if (channel == null) return false;
            if (channel.State == CommunicationState.Opened) return true;
            if (channel.State != CommunicationState.Opening)
            {
                channel.Open();
            }
            SpinWait.SpinUntil(() => channel.State == CommunicationState.Opened, TimeSpan.FromMilliseconds(200));
            _logger.Info("The channel should be open now ({0})", channel.State);
            return channel.State == CommunicationState.Opened;
        }

        /// <summary>
        /// Both timers start with infinite due time and period, so nothing fires until
        /// ResumeHeartbeat or ResetConnection arms them.
        /// </summary>
        public PortalCommunicator()
        {
            HeartbeatName = "PortalConnector";
            _heartbeatTimer = new Timer(HeartbeatCallback, null, Timeout.Infinite, Timeout.Infinite);
            lock (_synclock)
            {
                _localService = PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>();
            }
            _resetTimer = new Timer(ResetConnectionInternal, null, Timeout.Infinite, Timeout.Infinite);
        }

        /// <summary>
        /// Runs the full login: opens the channel, sends the credentials with the locally stored
        /// contract version, copies the portal's reply into the local service and pool, then
        /// registers each enabled, unexpired domain. The heartbeat starts only when every step
        /// succeeds; every exception is mapped to a failed result with a reason code instead of
        /// being thrown.
        /// </summary>
        public IDataConnectResult Authenticate(string customerId, string token)
        {
            _logger.Debug("PortalCommunicator: Authenticating {0}.", customerId);
            try
            {
                // Paired with ResumeSuspendedNotifications in the finally block, which runs on
                // every early return below as well.
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().SuspendAndCollectNotifications();
                IDataConnectResult response;
                // The scope owns the ConnectorDataContext resolved below and disposes it along
                // with the scope.
                using (var scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    var connector = CurrentChannel;

                    // A channel that cannot be brought to Opened within VerifyChannelOpen's short
                    // wait is reported as PortalDown without calling the portal.
                    if (!VerifyChannelOpen(connector))
                    {
                        return new DataConnectResult
                        {
                            ResultValue = ServiceConnectResult.Failed,
                            ReasonCode = ServiceConnectErrorCode.PortalDown
                        };
                    }

                    var request = new ConnectorAuthenticationRequest
                    {
                        AuthenticationToken = token,
                        CustomerId = customerId
                    };

                    using (var localData = scope.Resolve<ConnectorDataContext>())
                    {
                        // The contract version is read from the local Properties table; without
                        // that row the portal is not contacted and the result is UnspecifiedError.
                        var prop = localData.Properties.FirstOrDefault(p => p.PropertyName == "ContractVersion");
                        if (prop == null)
                        {
                            _logger.Error("FAILED reading ContractVersion from the local properties!");
                            return new DataConnectResult
                            {
                                ResultValue = ServiceConnectResult.Failed,
                                ReasonCode = ServiceConnectErrorCode.UnspecifiedError
                            };
                        }
                        request.ContractVersion = prop.PropertyValue;
                    }

                    response = connector.Authenticate(request);
                    // On rejection the portal's own response is returned as is; local session
                    // state, pool and heartbeat are left untouched, and listeners are told to
                    // refresh the connection and pool properties.
                    if (response.ResultValue != ServiceConnectResult.Success)
                    {
                        _logger.Warn("FAILED authenticating '{0}' with the portal: {1}", customerId, response.ReasonCode.ToString());
                        PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected,PoolInfo");
                        return response;
                    }

                    // The token and customer id stored here are what HeartbeatCallback and
                    // ResetConnectionInternal pass back into Authenticate when they log in again.
                    _localService.AuthenticationToken = token;
                    _localService.ConnectedSince = response.ConnectedSince;
                    _localService.CustomerId = customerId;
                    _localService.ConnectorId = response.ConnectorId;
                    _localService.IsPortalConnected = true;
                    // The provider pool is emptied and tagged with the new connector id; domains
                    // are added back only as their registration below succeeds.
                    var domains = PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>();
                    domains.Clear();
                    domains.ConnectorId = response.ConnectorId;
                    _localService.PortalCapabilities.ChannelsLeased = response.Capabilities.ChannelsLeased;
                    _localService.PortalCapabilities.ChannelsNotExpired = response.Capabilities.ChannelsNotExpired;
                    _localService.PortalCapabilities.ChannelsUsed = response.Capabilities.ChannelsUsed;
                    _localService.PortalCapabilities.QuotaLeased = response.Capabilities.QuotaLeased;
                    _localService.PortalCapabilities.QuotaSince = response.Capabilities.QuotaSince;
                    _localService.PortalCapabilities.QuotaUsed = response.Capabilities.QuotaUsed;
                    // The local list is cleared first, so this lookup can only match an entry
                    // added earlier from the same response; a domain name that occurs twice
                    // updates that entry instead of adding a second.
                    _localService.Domains.Clear();
                    foreach (var domain in response.Domains)
                    {
                        var local = _localService.Domains.FirstOrDefault(p => p.DomainName == domain.DomainName);
                        if (local == null)
                        {
                            _localService.Domains.Add(new LocalDomain(domain));
                        }
                        else
                        {
                            local.Expires = domain.Expires;
                            local.IsEnabled = domain.IsEnabled;
                        }
                    }
                    // A new data context is created here instead of the scoped one, so the domain
                    // list is written through its own context.
                    using (var localData = new ConnectorDataContext())
                    {
                        localData.AdjustDomainList(response.Domains.ToList());
                    }
                    // Only enabled domains whose Expires lies after the current UTC time are
                    // registered; each one gets up to five attempts.
                    foreach (var domain in _localService.Domains.Where(p => p.IsEnabled && p.Expires > DateTime.UtcNow))
                    {
                        IDataConnectResult configuration = null;
                        for (var i = 5 ; i > 0 ; --i)
                        {
                            configuration = connector.RegisterDomain(response.ConnectorId, domain.DomainName);
                            if (configuration.ResultValue != ServiceConnectResult.Success)
                            {
                                _logger.Warn("RegisterDomain {0} returned: {1} | {2}", domain.DomainName, configuration.ResultValue, configuration.ReasonCode);
                                // Thread.SpinWait(10) busy-loops ten iterations on the CPU; it
                                // does not sleep ten milliseconds, so the retries follow one
                                // another almost at once.
                                Thread.SpinWait(10);
                                continue;
                            }
                            _logger.Debug("RegisterDomain {0} returned: {1} | {2}", domain.DomainName, configuration.ResultValue.ToString(), configuration.ReasonCode.ToString());
                            // Only a successfully registered domain goes into the pool, so the
                            // pool ends up listing exactly the domains the portal accepted.
                            domains.Add(domain.DomainName);
                            break;
                        }
                        // The first domain that fails all attempts ends the method with that
                        // domain's result and reason. Domains registered before it stay in the
                        // pool, the heartbeat is not resumed and the change notification below is
                        // not sent.
                        if (configuration == null ||
                            configuration.ResultValue != ServiceConnectResult.Success)
                        {
                            return new DataConnectResult(
                                configuration == null ? ServiceConnectResult.Failed : configuration.ResultValue,
                                configuration == null ? ServiceConnectErrorCode.RegisterDomainFailed : configuration.ReasonCode
                                );
                        }
                    }
                }

                // The change notification is started on a task and not awaited, so Authenticate
                // returns without waiting for it.
                Task.Factory.StartNew(() =>
                {
                    PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("Properties,Capabilities,Domains,PoolInfo");
                });
                // Reached only after every domain registered, so the heartbeat starts only for a
                // fully established session.
                ResumeHeartbeat();
                return response;
            }
            catch (TimeoutException) // ServiceBusyException
            {
                _logger.Info("FAILED authentication - the Portal is busy (timeout)!");
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.PortalBusy
                };
            }
            catch (EndpointNotFoundException)
            {
                _logger.Info("FAILED authentication - the Portal is down (endpoint not found)!");
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.PortalDown
                };
            }
            catch (CommunicationObjectFaultedException)
            {
                _logger.Warn("FAILED authenticating {0} - retry later!", customerId);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.ConnectionLost
                };
            }
            catch (CommunicationObjectAbortedException)
            {
                _logger.Warn("FAILED authenticating {0}  - retry later", customerId);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.ConnectionLost
                };
            }
            catch (SecurityNegotiationException)
            {
                _logger.Warn("FAILED authenticating {0}  - security failed; see exception message", customerId);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.SecurityConfigurationFailed
                };
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED authenticating {0}!", customerId);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.UnspecifiedError
                };
            }
            finally
            {
                // The instance is resolved from the container again here; all other state changes
                // in this method go through the _localService field.
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ResumeSuspendedNotifications();
            }
        }

        /// <summary>
        /// Tears the session down: stops the heartbeat, sends the disconnect and closes the channel
        /// in the background, then resets local session state and the pool at once. Failures are
        /// logged or swallowed and never thrown.
        /// </summary>
        public void Disconnect()
        {
            _logger.Debug("Disconnecting from the Portal");
            try
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().SuspendAndCollectNotifications();
                // The heartbeat is stopped first so its callback cannot re-authenticate while the
                // session is being torn down.
                SuspendHeartbeat();
                using (var scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    try
                    {
                        #region transmit and close the connection
                        try
                        {
                            // The channel is captured before the task starts, but the lambda reads
                            // _currentChannel again for the remote call and clears the field after
                            // Close. The task is not awaited, so the local reset below runs
                            // without waiting for the portal.
                            var channel = _currentChannel as ICommunicationObject;
                            Task.Run(() =>
                            {
                                try
                                {
                                    // The remote disconnect is sent only over a channel that is
                                    // still Opened; a faulted or closed channel is left as it is,
                                    // and any error inside the task is swallowed.
                                    if (channel != null && channel.State == CommunicationState.Opened)
                                    {
                                        _currentChannel.Disconnect(_localService.ConnectorId,
                                            _localService.CustomerId);
                                        channel.Close();
                                        _currentChannel = null;
                                    }
                                }
                                catch
                                {
                                }
                            });
                        }
                        catch
                        {
                        }
                        #endregion
                        // This local reset runs whether or not the remote disconnect goes through.
                        // Of the capability values, only the three channel counters are zeroed
                        // here, along with ConnectedSince.
                        var pool = scope.Resolve<IConnectorProviderPool>();
                        pool.Clear();
                        _localService.IsPortalConnected = false;
                        _localService.Domains.Clear();
                        _localService.PortalCapabilities.ChannelsLeased = 0;
                        _localService.PortalCapabilities.ChannelsNotExpired = 0;
                        _localService.PortalCapabilities.ChannelsUsed = 0;
                        _localService.ConnectedSince = DateTime.MinValue;
                    }
                    catch (Exception ex)
                    {
                        _logger.Warn(ex, "FAILED disconnecting the PortalCommunicator!");
                    }
                }
            }
            catch (CommunicationException)
            {
                return;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED disconnecting the service from the portal!");
            }
            finally
            {
                // The property names passed here are the ones this method changed: connection
                // flag, capabilities, domains and pool.
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ResumeSuspendedNotifications("IsPortalConnected,Capabilities,Domains,PoolInfo");
            }
        }

        /// <summary>
        /// Reports whether the portal still knows this connector's session. It resolves the
        /// connector from the container instead of the cached CurrentChannel, so it attaches no
        /// handlers. A channel that is not Opened gives false without any call, and every exception
        /// also gives false.
        /// </summary>
        public override bool IsAlive()
        {
            var channel = PortalConnectorService.IoCContainer.Resolve<IPortalConnector>();
            var communication = channel as ICommunicationObject;
            if (communication == null || communication.State != CommunicationState.Opened)
            {
                return false;
            }
            try
            {
                _logger.Debug("Verifying IsAlive(session) against the portal");

                return channel.IsAlive(_localService.ConnectorId);
            }
            catch (EndpointNotFoundException)
            {
                return false;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED isAlive!");
                return false;
            }
        }

        /// <summary>
        /// Set by Open, by the channel's Opened and Closed handlers, by the Faulted handler and by
        /// ClearServiceChannel, so it follows the last event seen on the cached channel.
        /// </summary>
        public bool IsOpened { get; set; }

        /// <summary>
        /// Opens the cached channel, or a new one, with a 2-second timeout, and routes each kind of
        /// failure to a different recovery path instead of throwing. Called by
        /// ResetConnectionInternal, so a failure here that calls ResetConnection arms the reset
        /// timer again and the reconnect repeats every HeartbeatInterval seconds until it succeeds.
        /// </summary>
        public void Open()
        {
            IsOpened = false;
            // The host is declared outside the try so the DNS failure log can name it.
            string host = "";
            try
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().SuspendAndCollectNotifications();
                var communication = CurrentChannel as ICommunicationObject;
                if (communication == null)
                {
                    throw new CommunicationException("The current channel is not a Communication object!");
                }
                var endpoint = PortalConnectorService.IoCContainer.Resolve<DuplexChannelFactory<IPortalConnector>>().Endpoint.Address;
                host = endpoint.Uri.Host;
                // The resolved address is used only for the log line, but a failed lookup throws
                // SocketException before any open is attempted.
                var address = Dns.GetHostAddresses(host);
                _logger.Debug("Opening the connection to endpoint {0}:{1}.", address[0], endpoint.Uri.Port);
                communication.Open(TimeSpan.FromSeconds(2));
                // IsOpened and ConnectionOpened are set only after Open returned within the
                // timeout.
                IsOpened = true;
                OnConnectionOpened();
            }
            catch (System.Net.Sockets.SocketException)
            {
                _logger.Warn("DNS lookup failed for: {0}", host);
                OnServiceChannelFaulted(this, EventArgs.Empty);
            }
            catch (SecurityNegotiationException snex)
            {
                _logger.Warn("FAILED opening the connection to the portal - security negotiation failed!");
                _logger.Debug(snex);
                ResetConnection();
            }
            catch (EndpointNotFoundException)
            {
                _logger.Warn("FAILED opening the connection to the portal - endpoint not found!");
                ResetConnection();
            }
            catch (CommunicationObjectAbortedException)
            {
            }
            catch (CommunicationException cex)
            {
                _logger.Error(cex, "FAILED opening the connection to the portal!");
            }
            catch (TimeoutException)
            {
                _logger.Warn("FAILED opening the connection to the portal - timeout!");
                ResetConnection();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED opening the connection to the portal!");
            }
            finally
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ResumeSuspendedNotifications("IsPortalConnected,Capabilities,Domains,PoolInfo");
            }
        }

        /// <summary>
        /// Registers one domain with the portal for the current connector, then records it in the
        /// provider pool and upserts it into the local database. Results carry the connector id
        /// where one is known; exceptions become Timeout or UnspecifiedError results.
        /// </summary>
        public IDataConnectResult RegisterDomain(string domain)
        {
            _logger.Debug("Registering domain '{0}'...", domain);
            // Captured before the try so the catch blocks can return the connector id, which stays
            // Guid.Empty if the failure came first.
            var id = Guid.Empty;
            
            try
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().SuspendAndCollectNotifications();
                using (var scope = PortalConnectorService.IoCContainer.BeginLifetimeScope())
                {
                    // An empty connector id means no successful Authenticate, so the request is
                    // Denied with NotAuthenticated and the portal is not contacted.
                    if (_localService.ConnectorId == Guid.Empty)
                    {
                        return new DataConnectResult
                        {
                            ResultValue = ServiceConnectResult.Denied,
                            ReasonCode = ServiceConnectErrorCode.NotAuthenticated
                        };
                    }
                    id = _localService.ConnectorId;
                    var connector = PortalConnectorService.IoCContainer.Resolve<IPortalConnector>();
                    // A connector that is not Opened schedules a delayed reset and returns Retry
                    // with ConnectionLost, so the caller can try again after reconnecting.
                    if (connector == null || ((ICommunicationObject)connector).State != CommunicationState.Opened)
                    {
                        ResetConnection();
                        return new DataConnectResult()
                        {
                            ConnectorId = id,
                            ReasonCode = ServiceConnectErrorCode.ConnectionLost,
                            ResultValue = ServiceConnectResult.Retry
                        };
                    }

                    var result = connector.RegisterDomain(_localService.ConnectorId, domain);
                    _logger.Debug("... RegisterDomain returned [result={0}|code={1}].", result.ResultValue, result.ReasonCode);
                    // A rejection copies the portal's result and reason code but leaves
                    // ConnectorId unset, unlike the other failure results here.
                    if (result.ResultValue != ServiceConnectResult.Success)
                    {
                        return new DataConnectResult { ResultValue = result.ResultValue, ReasonCode = result.ReasonCode };
                    }
                    // The success result is a default-constructed DataConnectResult; none of the
                    // portal's fields are copied into it.
                    var response = new DataConnectResult();

                    var pool = scope.Resolve<IConnectorProviderPool>();
                    // A pool with no connector id yet takes the current one, so domains registered
                    // before any Authenticate populated it still carry an id.
                    if (pool.ConnectorId == Guid.Empty) pool.ConnectorId = id;
                    // An existing entry for the domain is removed before being added again, so it
                    // ends up registered once.
                    if (pool.ContainsDomain(domain))
                    {
                        pool.Remove(domain);
                    }
                    pool.Add(domain);
                    
                    using (var localData = scope.Resolve<ConnectorDataContext>())
                    {
                        var dom = localData.Domains.FirstOrDefault(p => p.DomainName == domain);
                        // First() throws InvalidOperationException if the portal returned no
                        // domains; the general catch then reports UnspecifiedError although the
                        // pool was already updated above.
                        var expires = result.Domains.First().Expires;

                        // Upsert by domain name: a new row is added enabled, an existing row gets
                        // the new expiry and is re-enabled; SaveChanges then writes either case.
                        if (dom == null)
                        {
                            localData.Domains.Add(new LocalDomain
                            {
                                DomainName = domain,
                                Expires = expires,
                                IsEnabled = true
                            });
                        }
                        else
                        {
                            dom.Expires = expires;
                            dom.IsEnabled = true;
                        }
                        localData.SaveChanges();
                    }
                    // Only the local database and the pool are updated here; _localService.Domains
                    // is left as it was before the call.
                    PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("Domains");
                    return response;
                }
            }
            catch (TimeoutException ex) // ServiceBusyException
            {
                _logger.Warn(ex, "FAILED registering domain {0}", domain);

                return new DataConnectResult() { ConnectorId = id, ReasonCode = ServiceConnectErrorCode.Timeout, ResultValue = ServiceConnectResult.Failed };
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED registering domain {0}", domain );

                return new DataConnectResult() { ConnectorId = id, ReasonCode = ServiceConnectErrorCode.UnspecifiedError, ResultValue = ServiceConnectResult.Failed };
            }
            finally
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ResumeSuspendedNotifications();
            }
        }

        /// <summary>
        /// Passes the credentials straight to the portal's test call and returns its result.
        /// Nothing local changes and notifications are not suspended; only endpoint and
        /// faulted-channel failures get specific reason codes.
        /// </summary>
        public IDataConnectResult TestAuthenticate(string kundennummer, string token)
        {
            _logger.Debug("TestAuthenticate for '" + kundennummer + "'");
            try
            {
                return PortalConnectorService.IoCContainer.Resolve<IPortalConnector>().TestAuthenticate(kundennummer, token);
            }
            catch (EndpointNotFoundException)
            {
                _logger.Warn("FAILED test authentication - the Portal is down (endpoint not found)!");
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.PortalDown
                };
            }
            catch (CommunicationObjectFaultedException ex)
            {
                _logger.Warn(ex, "FAILED authenticating {0}!", kundennummer);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.ConnectionLost
                };
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED authenticating {0}!", kundennummer);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.UnspecifiedError
                };
            }
        }

        /// <summary>
        /// Asks the portal to drop a domain for the given connector id and replaces the local
        /// domain list with the list the portal returns. The returned result carries only that
        /// list; the provider pool is not changed.
        /// </summary>
        public IDataConnectResult UnregisterDomain(Guid id, string domain)
        {
            try
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().SuspendAndCollectNotifications();
                var remoteResponse = PortalConnectorService.IoCContainer.Resolve<IPortalConnector>().UnregisterDomain(id, domain);
                // The local list is replaced wholesale from the response instead of having one
                // entry removed, so it mirrors the portal's view after the call.
                _localService.Domains.Clear();
                foreach (var d in remoteResponse.Domains.Select(d => new LocalDomain(d)))
                {
                    _localService.Domains.Add(d);
                }
                PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("Domains");
                return new DataConnectResult() { Domains = remoteResponse.Domains.ToList() };
            }
            catch (TimeoutException) // ServiceBusyException
            {
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.PortalBusy
                };
            }
            catch (EndpointNotFoundException)
            {
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.PortalDown
                };
            }
            catch (CommunicationException ex)
            {
                _logger.Warn(ex, "FAILED un-registering domain {0} - communication error!", domain);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.ConnectionLost
                };
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED to un-register domain {0}!", domain);
                return new DataConnectResult
                {
                    ResultValue = ServiceConnectResult.Failed,
                    ReasonCode = ServiceConnectErrorCode.UnspecifiedError
                };
            }
            finally
            {
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ResumeSuspendedNotifications();
            }
        }

        #region IDisposable Members
        /// <summary>
        /// Standard dispose pattern; the real work is in Dispose(bool).
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Idempotent through _isDisposed. With disposing set, the channel is cleared and any error
        /// from that is swallowed so Dispose never throws.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_isDisposed)
            {
                if (disposing)
                {
                    try
                    {
                        ClearServiceChannel();
                    }
                    catch
                    {
                    }
                }
                _isDisposed = true;
            }
        }
        #endregion

        #region Private member functions

        /// <summary>
        /// Detaches the event handlers, then aborts or closes the cached channel and drops it, and
        /// clears the service caches and the provider pool. The cleanup after the channel step runs
        /// even when no channel was cached, and its errors are swallowed.
        /// </summary>
        private void ClearServiceChannel()
        {
            _logger.Debug("Clearing the service channel.");
            if (_currentChannel != null)
            {
                var channel = (ICommunicationObject)_currentChannel;
                // Handlers are removed before Close or Abort so shutting the channel down cannot
                // call back into OnServiceChannelClosed or OnServiceChannelFaulted; the faulted
                // handler itself calls this method.
                channel.Closed -= OnServiceChannelClosed;
                channel.Opened -= OnServiceChannelOpened;
                channel.Faulted -= OnServiceChannelFaulted;
                try
                {
                    // A faulted channel cannot be closed gracefully, so it is aborted instead. If
                    // Close throws a communication or timeout error, the channel is aborted and
                    // the cache is dropped as well.
                    if (channel.State == CommunicationState.Faulted)
                    {
                        channel.Abort();
                    }
                    else
                    {
                        channel.Close();
                    }
                }
                catch (CommunicationException)
                {
                    channel.Abort();
                }
                catch (TimeoutException)
                {
                    channel.Abort();
                }
                // Dropping the cached instance makes the next CurrentChannel read create and wire
                // up a new channel.
                _currentChannel = null;
                IsOpened = false;
            }
            try
            {
                PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected");
                PortalConnectorService.IoCContainer.Resolve<PortalConnectorService>().ClearCaches();
                PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>().Clear();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Timer callback, run on a thread-pool thread. It brings the channel up through
        /// VerifyChannelOpen, which also opens a freshly created channel, and asks the portal
        /// whether the session is alive. A dead session clears the channel and logs in again with
        /// the stored credentials. Any exception clears the channel, so the next tick starts from a
        /// new one.
        /// </summary>
        private void HeartbeatCallback(object state)
        {
            try
            {
                var connector = CurrentChannel;
                if (!VerifyChannelOpen(connector))
                {
                    // A channel that did not reach Opened skips the liveness check, but the
                    // finally block still re-arms the timer.
                    return;
                }
                if (!connector.IsAlive(_localService.ConnectorId))
                {
                    ClearServiceChannel();
                    // A successful Authenticate calls ResumeHeartbeat, which arms the timer; the
                    // finally block then arms it again with the same interval, and the later
                    // Change sets the next tick.
                    Authenticate(_localService.CustomerId, _localService.AuthenticationToken);
                }
            }
            catch (EndpointNotFoundException)
            {
                ClearServiceChannel();
            }
            catch (CommunicationObjectFaultedException)
            {
                _logger.Debug("Heartbeat FAILED: CommunicationObjectFaultedException!");
                ClearServiceChannel();
            }
            catch (CommunicationException)
            {
                _logger.Debug("Heartbeat FAILED: CommunicationException!");
                ClearServiceChannel();
            }
            catch (TimeoutException)
            {
                _logger.Debug("Heartbeat FAILED: TimeoutException!");
                ClearServiceChannel();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED heartbeat!");
                ClearServiceChannel();
            }
            finally
            {
                PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected");
                // Re-armed only while _heartbeatActive holds. The period is infinite, so with
                // HeartbeatInterval = 30 the next tick comes 30 s after this callback finishes,
                // and ticks never overlap.
                lock (_synclock)
                {
                    if (_heartbeatActive)
                    {
                        _heartbeatTimer.Change(TimeSpan.FromSeconds(_localService.HeartbeatInterval), Timeout.InfiniteTimeSpan);
                    }
                }
            }
        }

        /// <summary>
        /// Handler for the channel's Closed event; it reads the new state from sender, which must
        /// therefore be the channel.
        /// </summary>
        private void OnServiceChannelClosed(object sender, EventArgs e)
        {
            _logger.Debug("The service channel changed state (state={0})!", ((ICommunicationObject)sender).State);
            IsOpened = false;
            PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected,PoolInfo");
        }

        /// <summary>
        /// Handles a channel fault in a fixed order: drop the channel, raise ConnectionFaulted,
        /// schedule a reconnect, then notify listeners. It does not read sender, so Open also calls
        /// it directly after a DNS failure.
        /// </summary>
        private void OnServiceChannelFaulted(object sender, EventArgs eventArgs)
        {
            _logger.Warn("The service channel FAULTED!");
            IsOpened = false;
            ClearServiceChannel();
            OnConnectionFaulted();
            ResetConnection();
            PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected,PoolInfo");
        }

        /// <summary>
        /// Handler for the channel's Opened event; it marks the communicator open and refreshes the
        /// connection and pool properties.
        /// </summary>
        private void OnServiceChannelOpened(object sender, EventArgs eventArgs)
        {
            _logger.Debug("The service channel changed state (state={0})!", ((ICommunicationObject)sender).State);
            IsOpened = true;
            PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("IsPortalConnected,PoolInfo");
        }

        /// <summary>
        /// Empties the pool, stops the heartbeat and arms the one-shot reset timer
        /// HeartbeatInterval seconds ahead. With an interval of 30, a reset 30 s later; another
        /// call before then moves the due time out again instead of adding a second run.
        /// </summary>
        private void ResetConnection()
        {
            _logger.Debug("Resetting the connection in {0} seconds", _localService.HeartbeatInterval);
            PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>().Clear();
            SuspendHeartbeat();
            _resetTimer.Change(TimeSpan.FromSeconds(_localService.HeartbeatInterval), Timeout.InfiniteTimeSpan);
        }

        /// <summary>
        /// Reset timer callback: drops the channel, opens a new one, and if it opened and
        /// auto-connect is on, logs in with the stored credentials. The heartbeat state becomes
        /// Alive on a successful login and Suspended when the channel is open but no login took
        /// place. When the open failed, the state stays as it was; Open's own failure handling may
        /// already have scheduled the next attempt.
        /// </summary>
        private void ResetConnectionInternal(object state)
        {
            _logger.Debug("Resetting the connection now!");
            try
            {
                ClearServiceChannel();
                Open();
                if (ValidateConnection())
                {
                    if (_localService.IsAutoConnect &&
                        Authenticate(_localService.CustomerId, _localService.AuthenticationToken).ResultValue ==
                        ServiceConnectResult.Success)
                    {
                        // auto connect successfully established!
                        HeartbeatState = HeartbeatStatus.Alive;
                        return;
                    }
                    // we were not able to successfully register; mark the heartbeat as suspended
                    HeartbeatState = HeartbeatStatus.Suspended;
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED reconnecting to the portal!");
            }
        }

        /// <summary>
        /// Marks the heartbeat active and schedules one tick HeartbeatInterval seconds ahead; later
        /// ticks come from HeartbeatCallback re-arming the timer.
        /// </summary>
        private void ResumeHeartbeat()
        {
            lock (_synclock)
            {
                _heartbeatActive = true;
                _heartbeatTimer.Change(TimeSpan.FromSeconds(_localService.HeartbeatInterval), Timeout.InfiniteTimeSpan);
            }
        }

        /// <summary>
        /// Clears the flag and disables the timer under the same lock HeartbeatCallback uses, so a
        /// callback already running will not re-arm it.
        /// </summary>
        private void SuspendHeartbeat()
        {
            lock (_synclock)
            {
                _heartbeatActive = false;
                _heartbeatTimer.Change(Timeout.Infinite, Timeout.Infinite);
            }
        }

        /// <summary>
        /// Checks only the cached field and never reads CurrentChannel, so it cannot create a
        /// channel; null or any state other than Opened gives false.
        /// </summary>
        private bool ValidateConnection()
        {
            if (_currentChannel == null)
            {
                return false;
            }
            return _currentChannel != null && ((ICommunicationObject)_currentChannel).State == CommunicationState.Opened;
        }
        #endregion
    }
}
