using Autofac;
using Autofac.Integration.Wcf;
using log4net;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Common.ServiceModel;
using braraVio.Common.ServiceModel.ComponentModel;
using braraVio.DataConnect;
using braraVio.DataConnect.Contracts;
using braraVio.DataConnect.Model;
using braraVio.PortalConnector.Contracts;
using braraVio.PortalConnector.Service.Data;
using braraVio.PortalConnector.Service.Model;
using braraVio.PortalConnector.Service.Properties;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Timer = System.Threading.Timer;


namespace braraVio.PortalConnector.Service
{

    /// <summary>
    /// System Service braraVio Portal Connector
    /// </summary>
    public class PortalConnectorService : ServiceBase
    {
        #region Instance level fields

        private readonly BlockingCollection<string> _suspendedNotifications = new BlockingCollection<string>();

        #endregion

        #region Static fields (private)

        private static ILog _logger;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes an instance of the <see cref="PortalConnectorService"/> class.
        /// </summary>
        public PortalConnectorService()
        {
            log4net.Config.XmlConfigurator.Configure();
            _logger = LoggerExtensions.Logger(typeof (PortalConnectorService));
            _logger.Info("Version: {0}", GetApplicationVersion());
#if DEBUG
            _logger.Warn("This is a Debug built service!");
#endif

            _logger.Debug("Opening the certificate store");
            X509Store store = new X509Store(StoreName.TrustedPublisher, StoreLocation.LocalMachine);
            store.Open(OpenFlags.ReadOnly);
            store.Certificates.Find(X509FindType.FindByIssuerName, "braraVioPortalCA", false);

            // Initialize the IoC container 
            InitializeIoC();

            // Get a life-time dependency scope for the service.
            LifetimeScope = IoCContainer.BeginLifetimeScope();

            // Initialize the service components.
            InitializeComponent();
        }

        ~PortalConnectorService()
        {
            try
            {
                LifetimeScope.Dispose();
            }
            catch
            {
                // Ignored
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// The property key of the authentication token.
        /// </summary>
        public static string AuthTokenTag = "AuthToken";

        /// <summary>
        /// Gets or sets the authentication token.
        /// </summary>
        public string AuthenticationToken
        {
            get
            {
                if (string.IsNullOrEmpty(_authenticationToken))
                {
                    ReadProperties();
                }

                return _authenticationToken;
            }
            set
            {
                if (_authenticationToken == value)
                {
                    return;
                }

                _authenticationToken = value;
                WriteProperty(AuthTokenTag, _authenticationToken);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the connected since time.
        /// </summary>
        public DateTime ConnectedSince
        {
            get { return _connectedSince; }
            set
            {
                _connectedSince = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="PortalCommunicator"/> instance.
        /// </summary>
        public PortalCommunicator Connector
        {
            get { return IoCContainer.Resolve<PortalCommunicator>(); }
        }

        /// <summary>
        /// Gets or sets the identifier for the connector.
        /// </summary>
        /// <value>
        /// The user connector identifier.
        /// </value>
        public Guid ConnectorId
        {
            get { return _connectorId; }
            set
            {
                _connectorId = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// The property key of the customer identifier.
        /// </summary>
        public static string CustomerIdTag = "CustomerId";

        /// <summary>
        /// Gets or sets the cached customer identifier.
        /// </summary>
// ReSharper disable once MemberCanBePrivate.Global
        public string CustomerId
        {
            get
            {
                if (string.IsNullOrEmpty(_customerId))
                {
                    ReadProperties();
                }

                return _customerId;
            }
            set
            {
                if (_customerId == value)
                {
                    return;
                }

                _customerId = value;
                WriteProperty("CustomerId", _customerId);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the connected local domains.
        /// </summary>
        public IList<LocalDomain> Domains
        {
            get
            {
                if (_domains == null)
                {
                    _domains = new ObservableCollection<LocalDomain>();
                    _domains.CollectionChanged += delegate { NotifyPropertyChanged(); };
                }
                return _domains;
            }
        }

        /// <summary>
        /// The property key of the formatter mode.
        /// </summary>
        public static string FormatterModeTag = "FormatterMode";

        /// <summary>
        /// Gets or sets the service formatter mode.
        /// </summary>
        /// <value>
        /// The formatter mode.
        /// </value>
        public FormatterMode FormatterMode
        {
            get
            {
                if (string.IsNullOrEmpty(_formatterMode))
                {
                    ReadProperties();
                }

                return string.IsNullOrEmpty(_formatterMode)
                    ? MessageFormatter.CurrentFormat
                    : (FormatterMode)Enum.Parse(typeof(FormatterMode), _formatterMode);
            }
            set
            {
                _formatterMode = value.ToString();
                WriteProperty("FormatterMode", _formatterMode);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// The property key of the heartbeat interval.
        /// </summary>
        public static string HeartbeatIntervalTag = "HeartbeatInterval";

        /// <summary>
        /// Gets or sets the heartbeat interval in seconds.
        /// </summary>
        public int HeartbeatInterval
        {
            get
            {
                if (!_heartbeatInterval.HasValue)
                {
                    _heartbeatInterval = ReadProperty(HeartbeatIntervalTag, 1000);
                }

                return _heartbeatInterval.Value;
            }
            set
            {
                if (_heartbeatInterval.HasValue && _heartbeatInterval.Value == value)
                {
                    return;
                }

                _heartbeatInterval = value;
                WriteProperty("HeartbeatInterval", value);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// The property key of the auto connect setting.
        /// </summary>
        public static string IsAutoConnectTag = "IsAutoConnect";

        /// <summary>
        /// Gets or sets a value indicating whether transparent connect and authenticate should be performed at service startup.
        /// </summary>
        public bool IsAutoConnect
        {
            get
            {
                if (!_isAutoConnect.HasValue)
                {
                    ReadProperties();
                }

                return _isAutoConnect.HasValue && _isAutoConnect.Value;
            }
            set
            {
                _isAutoConnect = value;
                WriteProperty("IsAutoConnect", value);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this service is connected to the portal.
        /// </summary>
        public bool IsPortalConnected
        {
            get { return _isPortalConnected == 1; }
            set
            {
                int newValue = value ? 1 : 0;
                Interlocked.Exchange(ref _isPortalConnected, newValue);
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the service life-time dependency injection scope.
        /// </summary>
        /// <value>
        /// The service dependency injection container.
        /// </value>
        public ILifetimeScope LifetimeScope { get; private set; }

        /// <summary>
        /// Gets or sets the portal capabilities.
        /// </summary>
        public IPortalCapabilities PortalCapabilities
        {
            get { return _portalCapabilities ?? (_portalCapabilities = new PortalCapabilities()); }
        }

        /// <summary>
        /// The property key of the service version.
        /// </summary>
        public static string ServiceVersionTag = "ServiceVersion";

        /// <summary>
        /// Gets or sets the service version.
        /// </summary>
        public Version ServiceVersion
        {
            get
            {
                if (_serviceVersion == null || _serviceVersion.Major == 0)
                {
                    ReadProperties();
                }

                return _serviceVersion;
            }
            set
            {
                if (_serviceVersion == value)
                {
                    return;
                }

                _serviceVersion = value;
                WriteProperty("ServiceVersion", value);
                NotifyPropertyChanged();
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Clears the caches.
        /// Clears the connection fields which have been received
        /// through the connection response.
        /// </summary>
        public void ClearCaches()
        {
            try
            {
                _connectedSince = DateTime.MinValue;
                _connectorId = Guid.Empty;
                _isAutoConnect = null;
                Domains.Clear();
                Interlocked.Exchange(ref _isPortalConnected, 0);
                _portalCapabilities = new PortalCapabilities();

                // Notify remote application that the values are being cleared.
                Task.Factory.StartNew(() =>
                    {
                        LifetimeScope.Resolve<NotifyChangesScheduler>()
                            .NotifyPropertyChanged("Capabilities,Domains");
                    });
            }
            catch (Exception ex)
            {
                _logger.Debug(ex, "FAILED clearing the service caches!");
            }
        }

        /// <summary>
        /// Gets the application version.
        /// </summary>
        /// <returns></returns>
        public static string GetApplicationVersion()
        {
            string version = "1.3.0.0"; // Some default value
            try
            {
                Assembly assembly = Assembly.GetAssembly(typeof(PortalConnectorService));
                var attribute = assembly.GetCustomAttribute(typeof(AssemblyFileVersionAttribute));
                AssemblyFileVersionAttribute fileVersionAttribute = attribute as AssemblyFileVersionAttribute;
                // ReSharper disable once PossibleNullReferenceException
                if (fileVersionAttribute != null)
                    version = fileVersionAttribute.Version;
                else
                {
                    Version v = assembly.GetName().Version;
                    version = $"{v.Major}.{v.Minor}.{v.Revision}.{v.Build}";
                }

            }
            catch
            {
                // Ignored
            }
            return version;
        }
        /// <summary>
        /// Resumes the property changed notifications.
        /// Notifications are no longer suspended and any pending property changed notitifcations are 
        /// sent of through a collection of the property names.
        /// </summary>
        /// <param name="propertyNames">The property names being changed.</param>
        public void ResumePropertyChanged(string propertyNames = null)
        {
            _isNotifyPropertyChangedSuspended = false;

            if (!string.IsNullOrEmpty(propertyNames))
            {
                NotifyPropertyChanged(propertyNames);
            }
        }

        public void Start(string[] args)
        {
            _logger.Info("Start command invoked (pid=" + Process.GetCurrentProcess().Id + ")");
            OnStart(args);
        }

        /// <summary>
        /// Suspends property changed notifications.
        /// </summary>
        public void SuspendPropertyChanged()
        {
            _isNotifyPropertyChangedSuspended = true;
        }

        #endregion

        #region Private methods

        #region Overrides

        protected override void OnStart(string[] args)
        {
            int pid = Process.GetCurrentProcess().Id;
            _logger.Info(string.Format(Resources.EventLogMessage_OnStart, pid), EventLogEntryType.Information);

            _authenticationTimer = new Timer(AuthenticationTimerCallback,
               null,
               Timeout.InfiniteTimeSpan,
               Timeout.InfiniteTimeSpan);

            _interactionHostTimer = new Timer(InteractionServiceHeartbeatCallback, null, -1, -1);

            // Check the interactionservice host.
            CheckInteractionHost();

            int attempts = 5;
            ProcessHelperResult result = default;
            try
            {

                do
                {
                    ProcessHelper.Execute("SqlLocalDB", "start MSSQLLocalDB -s", out result, 1000);
                    attempts--;
                    if (attempts == 5)
                    {
                        _logger.Info(string.Format(Resources.EventLogMessage_LocalDbWithRetries, attempts));
                    }
                    else
                    {
                        _logger.Warn(string.Format(Resources.EventLogMessage_LocalDbWithRetries, attempts));
                    }
                } while (result.IsFaulted && attempts > 0);
                
                if (result.IsFaulted)
                {
                    _logger.Error(string.Format(Resources.EventLogMessage_ErrorStartingLocalDb, pid));
                    return;
                }
            }
            catch (Exception)
            {
                _logger.Error(string.Format(Resources.EventLogMessage_ErrorStartingLocalDb, pid));
                return;
            }

            try
            {
                ReadProperties();

                if (IsAutoConnect)
                {
                    _logger.Debug("Attempting to Open the connection...");
                    Connector.Open();

                    var connectResult = Connector.Authenticate(CustomerId, AuthenticationToken);
                    if (connectResult.ResultValue == ServiceConnectResult.Success)
                    {
                        _authenticationTimer.Change(TimeSpan.FromSeconds(HeartbeatInterval), Timeout.InfiniteTimeSpan);
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                _logger.Error(ex);
            }
        }

        protected override void OnContinue()
        {
        }

        protected override void OnStop()
        {
            Disconnect();
        }

        #endregion

        /// <summary>
        /// Callback method for the connection heartbeat check.
        /// </summary>
        private void AuthenticationTimerCallback(object state)
        {
            var connectResult = Connector.Authenticate(CustomerId, AuthenticationToken);
            if (connectResult.ResultValue == ServiceConnectResult.Success)
            {
                if ((int)connectResult.ReasonCode == 15)
                {
                    _authenticationTimer.Change(
                        TimeSpan.FromSeconds(HeartbeatInterval),
                        Timeout.InfiniteTimeSpan);
                }
            }
        }


        /// <summary>
        /// Checks the state of the interaction service.
        /// </summary>
        private void CheckInteractionHost()
        {
            try
            {
                if (_interactionHost == null || _interactionHost.State != CommunicationState.Opened)
                {
                    CreateInteractionHost();
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.EventLogMessage_InteractionHostFailed);
                _interactionHost = null;
            }
        }

        /// <summary>
        /// Creates the interaction service.
        /// </summary>
        private void CreateInteractionHost()
        {
            _logger.Debug("Creating the interaction host");
            try
            {
                if (_interactionHost != null)
                {
                    if (_interactionHost.State == CommunicationState.Faulted)
                        _interactionHost.Abort();
                    else
                        _interactionHost.Close();

                    _interactionHost = null;
                }

                _interactionHost = IoCContainer.ResolveNamed<ServiceHost>("InteractionServiceHost");
                _interactionHost.Faulted += (sender, args) =>
                    {
                        _interactionHostTimer.Change(1000, -1);
                    };

                _interactionHost.Open();
                _logger.Debug("Done creating the interaction host");
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.EventLogMessage_InteractionHostFailed);
            }
        }

        /// <summary>
        /// Disconnects this instance and cleans-up.
        /// </summary>
        private void Disconnect()
        {
            _logger.Debug("Disconnecting from the portal.");
            try
            {
                Connector.Disconnect();
                var poolInstance = IoCContainer.Resolve<IConnectorProviderPool>();
                if (poolInstance != null)
                {
                    poolInstance.Clear();
                    poolInstance.ConnectorId = Guid.Empty;
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED disconnecting from the portal!");
            }
        }

        /// <summary>
        /// Callback method for the interaction service heartbeat check
        /// </summary>
        private void InteractionServiceHeartbeatCallback(object state)
        {
            if (_interactionHost != null &&
                _interactionHost.State != CommunicationState.Faulted)
            {
                return;
            }

            _logger.Debug("Re-creating the interaction host due to a faulted state!");
            CheckInteractionHost();
        }

        /// <summary>
        /// Raises the PropertyChanged event.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string property = null)
        {
            if (_isNotifyPropertyChangedSuspended)
                return;

            if (property == null)
                return;

            try
            {
                if (_isSuspendToCollectNotifications)
                {
                    if (_suspendedNotifications.Contains(property))
                        return;

                    _suspendedNotifications.Add(property);
                }
                else
                {
                    Task.Factory.StartNew(() =>
                    {
                        LifetimeScope.Resolve<NotifyChangesScheduler>()
                            .NotifyPropertyChanged(property);
                    });
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED notifying interaction partner (GUI); property={0}", property);
            }
        }

        /// <summary>
        /// Reads the properties.
        /// </summary>
        private void ReadProperties()
        {
            _logger.Debug("Reading properties from the database.");
            using (var database = LifetimeScope.Resolve<ConnectorDataContext>())
            {
                var properties = database.Properties.ToList();

                var localProperty = properties.FirstOrDefault(p => p.PropertyName == AuthTokenTag);
                if (localProperty != null)
                {
                    _authenticationToken = localProperty.PropertyValue;
                }

                localProperty = properties.FirstOrDefault(p => p.PropertyName == CustomerIdTag);
                if (localProperty != null)
                {
                    _customerId = localProperty.PropertyValue;
                }

                localProperty = properties.FirstOrDefault(p => p.PropertyName == FormatterModeTag);
                if (localProperty != null)
                {
                    _formatterMode = localProperty.PropertyValue;
                    MessageFormatter.CurrentFormat = (FormatterMode)Enum.Parse(typeof(FormatterMode), localProperty.PropertyValue);
                }

                localProperty = properties.FirstOrDefault(p => p.PropertyName == HeartbeatIntervalTag);
                if (localProperty != null)
                {
                    _heartbeatInterval = Convert.ToInt32(localProperty.PropertyValue);
                }

                localProperty = properties.FirstOrDefault(p => p.PropertyName == IsAutoConnectTag);
                if (localProperty != null)
                {
                    _isAutoConnect = Convert.ToBoolean(localProperty.PropertyValue);
                }

                localProperty = properties.FirstOrDefault(p => p.PropertyName == ServiceVersionTag);
                if (localProperty != null)
                {
                    _serviceVersion = Version.Parse(localProperty.PropertyValue);
                }
            }
        }

        /// <summary>
        /// Resumes the suspended notifications.
        /// </summary>
        /// <param name="properties">The properties.</param>
        // ReSharper disable once ParameterHidesMember
        internal void ResumeSuspendedNotifications(string properties = null)
        {
            _logger.Debug("Sending {0} suspended notifications", _suspendedNotifications.Count);
            try
            {
                if (!string.IsNullOrEmpty(properties))
                {
                    string[] names = properties.Split(',');
                    if (names.Length > 0)
                    {
                        foreach (var name in names.Where(property => !string.IsNullOrEmpty(property) &&
                                                                     !_suspendedNotifications.Contains(property)))
                        {
                            _suspendedNotifications.Add(name);
                        }
                    }
                }

                var scheduler = LifetimeScope.Resolve<NotifyChangesScheduler>();

                StringBuilder message = new StringBuilder();
                while (_suspendedNotifications.Any())
                {
                    var p = _suspendedNotifications.Take();

                    if (message.Length > 0)
                    {
                        message.Append(",");
                    }

                    message.Append(p);
                }

                _isSuspendToCollectNotifications = false;
                _logger.Debug("Sending suspended notifications as '{0}'", message.ToString());
                Task.Factory.StartNew(() => scheduler.NotifyPropertyChanged(message.ToString()));
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED sending collected notifications!");
            }
        }

        /// <summary>
        /// Sets the service to suspend and collect notifications.
        /// </summary>
        internal void SuspendAndCollectNotifications()
        {
            _isSuspendToCollectNotifications = true;
        }

        /// <summary>
        /// Reads the property.
        /// </summary>
        /// <typeparam name="T">Type of property value</typeparam>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns>
        /// Property value or <value>defaultValue</value> if property couldn't be found
        /// </returns>
        private T ReadProperty<T>(string propertyName, T defaultValue)
        {
            using (var database = LifetimeScope.Resolve<ConnectorDataContext>())
            {
                var value = database.Properties.FirstOrDefault(p => p.PropertyName == propertyName);
                return value == null ? defaultValue : (T)Convert.ChangeType(value.PropertyValue, typeof(T));
            }
        }

        /// <summary>
        /// Writes the property.
        /// </summary>
        /// <typeparam name="T">Type of the property value</typeparam>
        /// <param name="property">The property.</param>
        /// <param name="value">The value.</param>
        private void WriteProperty<T>([CallerMemberName] string property = null, T value = default(T))
        {
            _logger.Debug("Writing a property to the database: {0}", property);
            using (var database = LifetimeScope.Resolve<ConnectorDataContext>())
            {
                if (database.Properties.Any(p => p.PropertyName == property))
                    database.Properties.First(p => p.PropertyName == property).PropertyValue = value.ToString();
                else
                    database.Properties.Add(new LocalProperty { PropertyName = property, PropertyValue = value.ToString() });
                database.SaveChanges();
            }
        }
        #endregion

        #region IoC

        public static Autofac.IContainer IoCContainer { get; private set; }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Connector.Dispose();
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.ServiceName = "PortalConnectorService";
        }

        #endregion

        #region IoC output container
        /// <summary>
        /// Initializes the propery dependency injection.
        /// </summary>
        private void InitializeIoC()
        {
            _logger.Debug("Initializing IoC");
            var builder = new ContainerBuilder();

            // GUI 
            builder.RegisterType<BraraVioCache>().As<IBraraVioCache>().SingleInstance();

            // Communications

            // portal client channel.
            builder.RegisterType<UserConnectChannel>().As<IUserConnectChannel>().SingleInstance();

            // portal server proxy.
            builder.Register(c =>
            new DuplexChannelFactory<IPortalConnector>(typeof(UserConnectChannel), // Instance
                "UserConnectChannel")) // config element name
           .SingleInstance();

            builder.Register(c => c.Resolve<DuplexChannelFactory<IPortalConnector>>()
                                   .CreateChannel(new InstanceContext(c.Resolve<IUserConnectChannel>())))
           .UseWcfSafeRelease()
           .As<IPortalConnector>();

            // Client channels
            builder.Register(c =>
                    new DuplexChannelFactory<IRemoteUserConnector>(typeof(RemoteDataProvider),
                        "RemoteDataProvider")).SingleInstance();

            builder.Register(c => c.Resolve<DuplexChannelFactory<IRemoteUserConnector>>()
                .CreateChannel(new InstanceContext(c.Resolve<IRemoteDataProvider>())))
                .UseWcfSafeRelease()
                .As<IRemoteUserConnector>();

            // Interaction host
            builder.Register(context =>
                new ServiceHost(typeof(InteractionService))).Named<ServiceHost>("InteractionServiceHost")
                .InstancePerDependency().ExternallyOwned();

            // PortalCommunicator instance
            builder.RegisterType<PortalCommunicator>().SingleInstance();

            // interaction response
            builder.RegisterType<Contracts.Model.InteractionResult>().As<IInteractionResult>();

            // service properties
            builder.RegisterType<Contracts.Model.ServiceProperties>().As<IServiceProperties>();

            // authentication result.
            builder.RegisterType<DataConnectResult>().As<IDataConnectResult>();


            // Pool instance
            builder.RegisterType<ConnectorProviderPool>()
                  .As<IConnectorProviderPool>()
                  .SingleInstance();

            builder.RegisterType<ConnectorProviderPoolItem>()
                .As<IConnectorProviderPoolItem>(); // Single instance would cause the DataContexts to not refresh

            // ConnectorDataContext.
            builder.RegisterType<ConnectorDataContext>();

            // remote data provider instance.
            builder.RegisterType<RemoteDataProvider>().As<IRemoteDataProvider>();

            // org data provider of a local OrgDb instance (resolved with "container" and "odbPath").
            builder.RegisterType<OrgDataFacade.Model.OrgDataProvider>().As<OrgDataFacade.Public.IOrgDataProvider>();

            // remote data provider proxy.
            builder.RegisterType<RemoteDataProviderAdapter>();

            // service instance.
            builder.RegisterInstance(this).As<PortalConnectorService>().SingleInstance();

            // change scheduler instance.
            builder.RegisterType<NotifyChangesScheduler>().SingleInstance();

            IoCContainer = builder.Build();

            AppDomain.CurrentDomain.SetData(nameof(IoCContainer), IoCContainer);
            // Used to instantiate service instance (and broadcast receiver) at service startup
            var connectorPool = IoCContainer.Resolve<IConnectorProviderPool>();
        }
        #endregion

        #region Fields (private)

        private Timer _authenticationTimer;
        private string _authenticationToken;
        private DateTime _connectedSince;
        private Guid _connectorId;
        private string _customerId;
        private ObservableCollection<LocalDomain> _domains;
        private string _formatterMode;
        private int? _heartbeatInterval;
        private ServiceHost _interactionHost;
        private Timer _interactionHostTimer;
        private bool? _isAutoConnect;
        private int _isPortalConnected;
        private bool _isNotifyPropertyChangedSuspended;
        private bool _isSuspendToCollectNotifications;
        private IPortalCapabilities _portalCapabilities;
        private Version _serviceVersion;
        #endregion Fields (private)

    }
}
