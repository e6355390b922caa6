/*
 * Backs the main WPF window of a connector application that talks to an interaction service over a
 * WCF channel resolved from an Autofac lifetime scope. The window's commands test and save the
 * customer id and authentication token, connect and disconnect the portal, and lock, edit or
 * delete OrgDb instance entries, forwarding them to the current service connector. Once a
 * connector answers IsAlive, InitializeFromService starts parallel refreshes of properties,
 * capabilities, domains and instances, which hand their results to the UI thread through the
 * Dispatcher. A one-shot heartbeat timer re-creates the connector after the channel closes, faults
 * or proves dead, and CloseCurrentConnector re-arms it one second later when the new channel is
 * not alive. Two more timers refresh the connected-time text every second and clear status
 * messages ten seconds after the last one was set.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.ServiceModel;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Windows.ComponentModel;
using braraVio.Common.Windows.Input;
using braraVio.DataConnect.Data;
using braraVio.DataConnect.Model;
using braraVio.PortalConnector.Contracts;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.PortalConnector.Extensions;
using braraVio.PortalConnector.Model;
using braraVio.PortalConnector.Properties;
using braraVio.Web.Public;

namespace braraVio.PortalConnector.ViewModel
{
    public partial class MainViewModel : ViewModelBase, IDisposable
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(MainViewModel));

        /// <summary>
        /// Only these five commands are dependency properties; the other commands are plain
        /// auto-properties. GetValue and SetValue come from the base class, so the view model is
        /// itself a DependencyObject and has a Dispatcher.
        /// </summary>
        public static readonly DependencyProperty ConnectCommandProperty = DependencyProperty.Register(nameof(ConnectCommand), typeof (ICommand), typeof (MainViewModel), new FrameworkPropertyMetadata(null));
        public static readonly DependencyProperty DisconnectCommandProperty = DependencyProperty.Register(nameof(DisconnectCommand), typeof (ICommand), typeof (MainViewModel), new FrameworkPropertyMetadata(null));
        public static readonly DependencyProperty SaveSettingsCommandProperty = DependencyProperty.Register(nameof(SaveSettingsCommand), typeof(ICommand), typeof(MainViewModel), new FrameworkPropertyMetadata(null));
        public static readonly DependencyProperty ShowServiceEditorCommandProperty = DependencyProperty.Register(nameof(ShowServiceEditorCommand), typeof(ICommand), typeof(MainViewModel), new FrameworkPropertyMetadata(null));
        public static readonly DependencyProperty TestAuthenticationCommandProperty = DependencyProperty.Register(nameof(TestAuthenticationCommand), typeof(ICommand), typeof(MainViewModel), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Bound list of portal domains; it is only changed inside Dispatcher.Invoke, because WPF
        /// raises an error when a bound ObservableCollection is modified off the UI thread.
        /// </summary>
        private readonly ObservableCollection<IPortalDomain> _domains = new ObservableCollection<IPortalDomain>();
        /// <summary>
        /// Lock taken while the channel state is read in IsInteractionChannelConnected.
        /// </summary>
        private readonly object _syncObject = new object();
        /// <summary>
        /// Backing field of AuthenticationToken; any change resets IsTestAuthenticationOk.
        /// </summary>
        private string _authenticationToken;
        private bool _isDisposed;
        private IPortalCapabilities _portalCapabilities;
        /// <summary>
        /// One-shot timer: each Change call arms it for a single callback, and nothing re-arms it
        /// periodically, so HeartbeatCallback runs again only when a close, fault or failed
        /// disconnect schedules it.
        /// </summary>
        private readonly Timer _heartbeatTimer;
        private int _selectedTab;
        private ServiceViewModel _serviceViewModel;
        private OrgDbInstanceModel _selectedOrgDbInstance;
        private string _customerId;
        private DateTime _connectedSince;
        /// <summary>
        /// Created lazily by CurrentConnector and replaced by HeartbeatCallback; set back to null
        /// when CloseCurrentConnector shuts the channel.
        /// </summary>
        private IInteractionService _currentConnector;
        private readonly Timer _connectionTimeTimer;
        private readonly Timer _messageFadeOutTimer;
        /// <summary>
        /// Nullable so the check box can bind to it, but the setter turns null into false.
        /// </summary>
        private bool? _isConnectOnStart;
        private bool? _isPortalConnected;
        private string _messages;

        public MainViewModel()
        {
            // Created disarmed (infinite due time and period); it starts only when something calls
            // Change.
            _heartbeatTimer = new Timer(HeartbeatCallback, null, Timeout.Infinite, Timeout.Infinite);
            // Ticks every second from construction and passes this view model as the timer state,
            // which the static callback casts back.
            _connectionTimeTimer = new Timer(ConnectionTimeTimerCallback, this, 1000, 1000);
            // Disarmed until the Messages setter arms it.
            _messageFadeOutTimer = new Timer(MessageFadeOutTimerCallback, this, Timeout.Infinite, Timeout.Infinite);

            // Child lifetime scope of the application container; every connector is resolved from
            // it, and Dispose releases it.
            Scope = (Application.Current.Container()).BeginLifetimeScope();

            // here are all the business logic commands
            ConnectCommand = new RelayCommand(ExecuteConnectCommand, CanExecuteConnectCommand);
            DisconnectCommand = new RelayCommand(ExecuteDisconnectCommand);
            SaveSettingsCommand = new RelayCommand(ExecuteSaveSettingsCommand, CanExecuteSaveSettingsCommand);
            ShowServiceEditorCommand = new RelayCommand(ExecuteShowEditor, CanExecuteShowEditor);
            TestAuthenticationCommand = new RelayCommand(ExecuteTestAuthenticationCommand, CanExecuteTestAuthentication);
            IsConnectOnStartCommand = new RelayCommand(ExecuteIsConnectOnStartCommand, CanExecuteIsConnectOnStartCommand);

            // These commands are enabled only when the command parameter is an IPortalDomain.
            RegisterDomainCommand = new RelayCommand(ExecuteRegisterDomainCommand, o => o is IPortalDomain);
            UnregisterDomainCommand = new RelayCommand(ExecuteUnregisterDomainCommand, o => o is IPortalDomain);

            // No CanExecute predicate, so Add stays enabled even while the channel is down.
            AddEntryCommand = new RelayCommand(ExecuteAddEntryAsync);
            // Delete and Modify require both an open channel and a selected instance.
            DeleteEntryCommand = new RelayCommand(ExecuteDeleteEntry, o => IsInteractionChannelConnected && SelectedOrgDbInstance != null);
            ModifyEntryCommand = new RelayCommand(ExecuteModifyEntry, o => IsInteractionChannelConnected && SelectedOrgDbInstance != null);
            LockAllOrgDbInstances = new RelayCommand(ExecuteLockAllOrgDbInstances, CanExecuteLockAllOrgDbInstances);
            LockOrgDbEntry = new RelayCommand(ExecuteLockOrgDbEntry, o => SelectedOrgDbInstance != null);
            UnlockAllOrgDbInstances = new RelayCommand(ExecuteUnlockAllOrgDbInstances, CanExecuteUnlockAllOrgDbInstances);
        }

        /// <summary>
        /// Values last loaded from or saved to the service; comparing the editable properties
        /// against them tells whether the user has unsaved edits.
        /// </summary>
        private string AuthenticationTokenShadow { get; set; }
        private string CustomerIdShadow { get; set; }
        /// <summary>
        /// Becomes true only after a successful test authentication and false again whenever the
        /// token or customer id changes, so Save needs a fresh test after every edit.
        /// </summary>
        private bool IsTestAuthenticationOk { get; set; }
        private ILifetimeScope Scope { get; }

        public ICommand AddEntryCommand { get; private set; }

        public ICommand ConnectCommand
        {
            get { return (ICommand) GetValue(ConnectCommandProperty); }
            private set { SetValue(ConnectCommandProperty, value); }
        }

        public ICommand DeleteEntryCommand { get; private set; }

        public ICommand DisconnectCommand
        {
            get { return (ICommand) GetValue(DisconnectCommandProperty); }
            private set { SetValue(DisconnectCommandProperty, value); }
        }
        public ICommand IsConnectOnStartCommand { get; private set; }

        public ICommand LockAllOrgDbInstances { get; private set; }

        public ICommand LockOrgDbEntry { get; private set; }

        public ICommand ModifyEntryCommand { get; private set; }

        public ICommand RegisterDomainCommand { get; private set; }

        public ICommand SaveSettingsCommand
        {
            get { return (ICommand) GetValue(SaveSettingsCommandProperty); }
            private set { SetValue(SaveSettingsCommandProperty, value); }
        }

        public ICommand ShowServiceEditorCommand
        {
            get { return (ICommand) GetValue(ShowServiceEditorCommandProperty); }
            private set { SetValue(ShowServiceEditorCommandProperty, value); }
        }

        public ICommand TestAuthenticationCommand
        {
            get { return (ICommand) GetValue(TestAuthenticationCommandProperty); }
            private set { SetValue(TestAuthenticationCommandProperty, value); }
        }

        public ICommand UnlockAllOrgDbInstances { get; private set; }

        public ICommand UnregisterDomainCommand { get; private set; }

        /// <summary>
        /// Setting a different value clears IsTestAuthenticationOk; setting the same value returns
        /// early and leaves the flag as it was.
        /// </summary>
        public string AuthenticationToken
        {
            get { return _authenticationToken; }
            set
            {
                if (_authenticationToken == value)
                {
                    return;
                }
                _authenticationToken = value;
                IsTestAuthenticationOk = false;
                OnPropertyChanged(nameof(AuthenticationToken));
            }
        }

        /// <summary>
        /// Text for the connected-time label; falls back to the not-connected message unless the
        /// portal is connected and ConnectedSince is set and not in the future.
        /// </summary>
        public string CalculatedConnectionTime
        {
            get
            {
                if (IsPortalConnected != null && IsPortalConnected.Value && ConnectedSince != DateTime.MinValue && ConnectedSince <= DateTime.UtcNow)
                {
                    var ds = DateTime.UtcNow - ConnectedSince;
                    // Example: 2 days 4 hours ago gives Days 2 and uses Format_DaysHours; 1 day 3
                    // hours uses Format_DayHours; 5 hours 10 minutes gives Days 0 and uses
                    // Format_HoursMinsSecs. The day count is passed in each case.
                    var res = (ds.Days > 1)
                        ? String.Format(Resources.Format_DaysHours, ds.Days, ds.Hours, ds.Minutes)
                        : (ds.Days > 0) ? String.Format(Resources.Format_DayHours, ds.Days, ds.Hours, ds.Minutes) : String.Format(Resources.Format_HoursMinsSecs, ds.Days, ds.Hours, ds.Minutes, ds.Seconds);
                    return Resources.Format_ConnectedSince + Environment.NewLine + res;
                }
                return Resources.Message_NotConnectedToPortal;
            }
        }

        /// <summary>
        /// Raises a change for CalculatedConnectionTime as well, because that property is derived
        /// from this one.
        /// </summary>
        public DateTime ConnectedSince
        {
            get { return _connectedSince; }
            set
            {
                _connectedSince = value;
                OnPropertyChanged(nameof(ConnectedSince));
                OnPropertyChanged(nameof(CalculatedConnectionTime));
            }
        }

        public string CustomerId
        {
            get { return _customerId; }
            set
            {
                if (_customerId == value)
                {
                    return;
                }
                _customerId = value;

                IsTestAuthenticationOk = false;
                OnPropertyChanged(nameof(CustomerId));
            }
        }
        public ObservableCollection<IPortalDomain> Domains
        {
            get
            {
                return _domains;
            }
        }

        /// <summary>
        /// Creates the connector on first access; after CloseCurrentConnector nulls the field, the
        /// next access resolves a fresh one.
        /// </summary>
        public IInteractionService CurrentConnector
        {
            get
            {
                return _currentConnector ?? (_currentConnector = InitializeCurrentConnector());
            }
        }
        /// <summary>
        /// Casts the running application to IPortalConnectorApp, so it throws if the application
        /// object does not implement that interface.
        /// </summary>
        public bool IsPoolInfoTabEnabled
        {
            get
            {
                return IsInteractionChannelConnected && ((IPortalConnectorApp)Application.Current).IsInsightEnabled;
            }
        }

        /// <summary>
        /// Calls InvalidateRequerySuggested so WPF re-evaluates the CanExecute predicates of the
        /// bound commands after the portal state changes.
        /// </summary>
        public bool? IsPortalConnected
        {
            get { return _isPortalConnected; }
            set
            {
                _isPortalConnected = value;
                CommandManager.InvalidateRequerySuggested();
                OnPropertyChanged(nameof(IsPortalConnected));
            }
        }

        public bool? IsConnectOnStart
        {
            get { return _isConnectOnStart; }
            set
            {
                if (value == null) value = false;
                _isConnectOnStart = value;
                OnPropertyChanged(nameof(IsConnectOnStart));
            }
        }

        /// <summary>
        /// True only when a connector exists and its WCF state is Opened; any exception, such as a
        /// failed cast or a failed state read, is reported as not connected.
        /// </summary>
        public bool IsInteractionChannelConnected
        {
            get
            {
                try
                {
                    lock (_syncObject)
                    {
                        return _currentConnector != null && ((ICommunicationObject)_currentConnector).State == CommunicationState.Opened;
                    }
                }
                catch
                {
                    return false;
                }
            }
        }

        public string MainWindowTitle
        {
            // Formats the window title with the file version from GetApplicationVersion.
            get { return string.Format(Resources.Title_MainWindow, GetApplicationVersion()); }
        }

        public string Messages
        {
            get { return _messages; }
            set
            {
                _messages = value;
                // Each set restarts the ten-second countdown, so the text clears ten seconds after
                // the latest set. Example: messages at 0 s and 6 s clear at 16 s.
                _messageFadeOutTimer.Change(TimeSpan.FromSeconds(10), Timeout.InfiniteTimeSpan);
                OnPropertyChanged(nameof(Messages));
            }
        }
        public ObservableCollection<OrgDbInstanceModel> OrgDbInstances { get; } = new ObservableCollection<OrgDbInstanceModel>();
        
        public OrgDbInstanceModel SelectedOrgDbInstance
        {
            get { return _selectedOrgDbInstance; }
            set
            {
                if (value == _selectedOrgDbInstance) return;

                _selectedOrgDbInstance = value;
                OnPropertyChanged(nameof(SelectedOrgDbInstance));
            }
        }

        public IPortalCapabilities PortalCapabilities
        {
            get
            {
                return _portalCapabilities;
            }
            set
            {
                _portalCapabilities = value;
                OnPropertyChanged(nameof(PortalCapabilities));
            }
        }

        public int SelectedTab
        {
            get
            {
                return _selectedTab;
            }
            set
            {
                _selectedTab = value;
                OnPropertyChanged(nameof(SelectedTab));
            }
        }
        public ServiceViewModel ServiceViewModel
        {
            get
            {
                return _serviceViewModel ?? (_serviceViewModel = new ServiceViewModel(this));
            }
        }

        /// <summary>
        /// Window size is written to user settings and saved at once on every set, so each resize
        /// step hits the settings store.
        /// </summary>
        public double WindowHeight
        {
            get { return Settings.Default.TotalHeight; }
            set
            {
                Settings.Default.TotalHeight = value;
                Settings.Default.Save();
            }
        }

        public double WindowWidth
        {
            get { return Settings.Default.TotalWidth; }
            set
            {
                Settings.Default.TotalWidth = value;
                Settings.Default.Save();
            }
        }

        /// <summary>
        /// Prefers the AssemblyFileVersion attribute; without it uses the four-part assembly
        /// version; if either read throws, the error is logged and the initial literal is returned.
        /// </summary>
        public static string GetApplicationVersion()
        {
            var version = "1.3.1";
            try
            {
                var assembly = Assembly.GetExecutingAssembly();
                var fvAttribute = assembly.GetCustomAttribute(typeof(AssemblyFileVersionAttribute)) as AssemblyFileVersionAttribute;
                if (fvAttribute != null)
                {
                    version = fvAttribute.Version;
                }
                else
                {
                    var v = assembly.GetName().Version;
                    version = string.Format("{0}.{1}.{2}.{3}", v.Major, v.Minor, v.Build, v.Revision);
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED retrieving the application's file version!");
            }
            return version;
        }

        /// <summary>
        /// With no open channel, resets to an empty capabilities object; otherwise asks the service
        /// and assigns the reply on the UI thread. Errors are logged, and the old capabilities
        /// stay.
        /// </summary>
        public void UpdateCapabilities()
        {
            _logger.Debug("Updating capabilities...");

            try
            {
                if (!IsInteractionChannelConnected)
                {
                    PortalCapabilities = new PortalCapabilities();
                    return;
                }

                var capabilities = CurrentConnector.GetCapabilities();

                Dispatcher.Invoke(() => PortalCapabilities = capabilities);
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED updating the service capabilities!");
            }
        }

        /// <summary>
        /// Runs on a worker thread when started by InitializeFromService; the service call happens
        /// on that thread, and only the collection update runs on the UI thread.
        /// </summary>
        public void UpdateDomains()
        {
            _logger.Debug("Updating domains...");

            try
            {
                if (!IsInteractionChannelConnected)
                {
                    Dispatcher.Invoke(() => _domains.Clear());
                    return;
                }
                var domains = CurrentConnector.GetDomains();
                Dispatcher.Invoke(() =>
                                  {
                                      _domains.Clear();
                                      // A null reply from the service leaves the list empty
                                      // instead of throwing.
                                      if (domains == null) return;

                                      foreach (var domain in domains)
                                      {
                                          _domains.Add(domain);
                                      }
                                  });
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED updating the domains!");
            }
        }

        /// <summary>
        /// Reloads the instance list from the service, wrapping each service record in an
        /// OrgDbInstanceModel; with no open channel the list is just cleared.
        /// </summary>
        internal void UpdateOrgDbInstaces()
        {
            _logger.Debug("Updating OrgDb instances...");

            try
            {
                if (!IsInteractionChannelConnected)
                {
                    Dispatcher.Invoke(() => OrgDbInstances.Clear());
                    return;
                }

                var databases = CurrentConnector.GetOrgDbInstancesCollection();

                Dispatcher.Invoke(() =>
                                  {
                                      OrgDbInstances.Clear();
                                      if (databases == null) return;
                                      // The Select is run lazily inside the UI-thread delegate, so
                                      // each model is built on the UI thread.
                                      foreach (var database in databases.Select(s => new OrgDbInstanceModel(s)))
                                      {
                                          OrgDbInstances.Add(database);
                                      }
                                  });
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED to load the ODB instances from the service!");
            }
        }

        /// <summary>
        /// Copies the service's connection settings into the bindable properties on the UI thread;
        /// with no open channel it only marks the portal as disconnected.
        /// </summary>
        public void UpdateProperties()
        {
            _logger.Debug("Updating properties...");
            try
            {
                if (!IsInteractionChannelConnected)
                {
                    Dispatcher.Invoke(() =>
                                      {
                                          ConnectedSince = DateTime.MinValue;
                                          IsPortalConnected = false;
                                      });
                    return;
                }

                var properties = CurrentConnector.GetProperties();
                Dispatcher.Invoke(() =>
                                  {
                                      AuthenticationToken = properties.AuthToken;
                                      ConnectedSince = properties.ConnectedSince;
                                      CustomerId = properties.CustomerId;
                                      IsConnectOnStart = properties.IsConnectOnStart;
                                      IsPortalConnected = properties.IsPortalConnected;

                                      // Setting the shadows after the properties makes them equal,
                                      // so Save stays disabled and Test becomes possible only
                                      // after the user edits a value.
                                      AuthenticationTokenShadow = AuthenticationToken;
                                      CustomerIdShadow = CustomerId;
                                  });
            }
            catch(Exception e)
            {
                _logger.Error(e, "FAILED updating the service properties!");
            }
        }

        /// <summary>
        /// Refreshes only the portal-connected flag. ConnectedSince is cleared only when the
        /// channel itself is down.
        /// </summary>
        public void UpdateIsPortalConnected()
        {
            try
            {
                if (!IsInteractionChannelConnected)
                {
                    Dispatcher.Invoke(() =>
                    {
                        ConnectedSince = DateTime.MinValue;
                        IsPortalConnected = false;
                    });
                    return;
                }
                var isConnected = CurrentConnector.IsPortalConnected();

                Dispatcher.Invoke(() =>
                {
                    IsPortalConnected = isConnected;
                });
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED updating the service properties!");
            }
        }

        /// <summary>
        /// Shows a modal fatal-error box owned by the main window and shuts the application down
        /// once the user closes it.
        /// </summary>
        public static void ShutdownOnErrorWithMessageBox()
        {
            MessageBox.Show(Application.Current.MainWindow,
                            Resources.Error_FatalError + Environment.NewLine + Resources.Message_RestartApplication + Environment.NewLine + Resources.Message_NotifyAdminOnError,
                            Resources.Caption_FatalError,
                            MessageBoxButton.OK,
                            MessageBoxImage.Hand);
            Application.Current.Shutdown();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Idempotent: a second call returns at once. Managed cleanup closes the connector before
        /// disposing the scope it was resolved from.
        /// </summary>
        protected void Dispose(bool isDisposing)
        {
            if (_isDisposed)
            {
                return;
            }

            if (isDisposing)
            {
                CloseCurrentConnector();
                Scope?.Dispose();
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Connect needs a token that Guid.TryParse accepts and a customer id of exactly eight
        /// characters. Example: token "3f2504e0-4f89-11d3-9a0c-0305e82c3301" with id "12345678"
        /// enables it; id "1234567" does not.
        /// </summary>
        private bool CanExecuteConnectCommand(object arg)
        {
            Guid adummy;
            return Guid.TryParse(AuthenticationToken, out adummy)
                   && !string.IsNullOrEmpty(CustomerId)
                   && CustomerId.Length == 8;
        }

        private bool CanExecuteIsConnectOnStartCommand(object o)
        {
            return IsInteractionChannelConnected;
        }

        /// <summary>
        /// Lock all is enabled only when at least one instance is not yet disabled; an empty list
        /// gives false.
        /// </summary>
        private bool CanExecuteLockAllOrgDbInstances(object o)
        {
            if(OrgDbInstances.Any())
            {
                return OrgDbInstances.Any(e => !e.IsDisabled);
            }
            return false;
        }

        private bool CanExecuteShowEditor(object arg)
        {
            return true;
        }

        /// <summary>
        /// Save needs a value that differs from the last loaded or saved one and a successful test
        /// made after the last edit.
        /// </summary>
        private bool CanExecuteSaveSettingsCommand(object o)
        {
            return (AuthenticationToken != AuthenticationTokenShadow || CustomerId != CustomerIdShadow) && IsTestAuthenticationOk;
        }

        /// <summary>
        /// Test is enabled when the token changed and parses as a Guid, or when the customer id
        /// changed and has eight characters; unchanged values alone do not enable it.
        /// </summary>
        private bool CanExecuteTestAuthentication(object o)
        {
            Guid adummy;
            return (AuthenticationToken != AuthenticationTokenShadow && Guid.TryParse(AuthenticationToken, out adummy))
                   || (CustomerId != CustomerIdShadow
                       && !string.IsNullOrEmpty(CustomerId)
                       && CustomerId.Length == 8);
        }

        /// <summary>
        /// Unlock all is enabled only when at least one instance is disabled; an empty list gives
        /// false.
        /// </summary>
        private bool CanExecuteUnlockAllOrgDbInstances(object o)
        {
            if(OrgDbInstances.Any())
            {
                return OrgDbInstances.Any(e => e.IsDisabled);
            }
            return false;
        }

        /// <summary>
        /// Resets the bound lists and the portal flag on the UI thread; Dispatcher.Invoke blocks
        /// the calling thread until this is done.
        /// </summary>
        private void ClearAll()
        {
            try
            {
                Dispatcher.Invoke(() =>
                                  {
                                      Domains.Clear();
                                      OrgDbInstances.Clear();
                                      IsPortalConnected = false;
                                  });
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED scheduling the ClearAll task!");
            }
        }

        /// <summary>
        /// Tears down the channel and schedules a heartbeat one second later, which builds and
        /// probes a new connector. Every exception is swallowed, so callers such as the Faulted
        /// handler and Dispose do not see failures here.
        /// </summary>
        private void CloseCurrentConnector()
        {
            _logger.Debug("Closing the current interaction service connector.");
            try
            {
                ClearAll();
                var communicationObject = _currentConnector as ICommunicationObject;
                if (communicationObject != null)
                {
                    // Handlers are removed before Close or Abort, so shutting this channel down
                    // does not call back into CurrentConnectorOnClosed or
                    // CurrentConnectorOnFaulted.
                    communicationObject.Closed -= CurrentConnectorOnClosed;
                    communicationObject.Faulted -= CurrentConnectorOnFaulted;

                    // A faulted WCF channel must be aborted; calling Close on it throws
                    // CommunicationObjectFaultedException.
                    if (communicationObject.State == CommunicationState.Faulted)
                    {
                        communicationObject.Abort();
                    }
                    else
                    {
                        communicationObject.Close();
                    }
                    _currentConnector = null;
                }

                OnPropertyChanged(nameof(IsInteractionChannelConnected));
                OnPropertyChanged(nameof(IsPoolInfoTabEnabled));
                // One-shot: the heartbeat fires once after one second.
                _heartbeatTimer.Change(1000, Timeout.Infinite);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Each message is followed by a line break. Example: ("A", "B") gives "A", newline, "B",
        /// newline.
        /// </summary>
        private string CombineMessages(params string[] messages)
        {
            var sb = new StringBuilder();
            foreach (var message in messages)
            {
                sb.AppendLine(message);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Raises CalculatedConnectionTime on the UI thread every second so the elapsed-time text
        /// keeps counting. Errors, for example during shutdown, are ignored.
        /// </summary>
        private static void ConnectionTimeTimerCallback(object state)
        {
            var obj = state as MainViewModel;
            if (obj == null)
            {
                return;
            }

            try
            {
                obj.Dispatcher.Invoke(() => obj.OnPropertyChanged(nameof(obj.CalculatedConnectionTime)));
            }
            catch
            {
            }
        }

        /// <summary>
        /// A closed channel is replaced by a new connector built by the heartbeat one second later.
        /// </summary>
        private void CurrentConnectorOnClosed(object sender, EventArgs eventArgs)
        {
            _heartbeatTimer.Change(1000, Timeout.Infinite);
        }

        /// <summary>
        /// A faulted channel is closed, and CloseCurrentConnector then schedules the heartbeat.
        /// </summary>
        private void CurrentConnectorOnFaulted(object sender, EventArgs eventArgs)
        {
            CloseCurrentConnector();
        }

        /// <summary>
        /// Runs on the UI thread and calls the service once per enabled instance. Each model is
        /// marked disabled before its call, so if a call throws the loop stops: that model already
        /// shows disabled and later ones are untouched.
        /// </summary>
        private void ExecuteLockAllOrgDbInstances(object o)
        {
            try
            {
                var context = CurrentConnector;
                foreach (var model in OrgDbInstances.Where(p => !p.IsDisabled))
                {
                    model.IsDisabled = true;
                    context.LockOrgDbInstance(model.UniqueId, true);
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED locking all OrgDb entries!");
            }
        }

        /// <summary>
        /// Mirror of lock all: re-enables each disabled instance locally and sends false to the
        /// service, stopping at the first failing call.
        /// </summary>
        private void ExecuteUnlockAllOrgDbInstances(object o)
        {
            try
            {
                var context = CurrentConnector;
                foreach (var model in OrgDbInstances.Where(p => p.IsDisabled))
                {
                    model.IsDisabled = false;
                    context.LockOrgDbInstance(model.UniqueId, false);
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED unlocking all OrgDb entries!");
            }
        }
        /// <summary>
        /// The command parameter must be a boxed bool, because the cast throws otherwise. The
        /// exception surfaces at the await and is logged. Only IsConnectOnStart is set in the
        /// properties sent to the service.
        /// </summary>
        private async void ExecuteIsConnectOnStartCommand(object o)
        {
            try
            {
                await Task.Factory.StartNew(() =>
                {
                    CurrentConnector.SetProperties(new ServiceProperties() { IsConnectOnStart = (bool)o });

                    Dispatcher.Invoke(() =>
                    {
                        Messages = Messages + string.Format("ConnectOnStart: {0}", o) + Environment.NewLine;
                    });
                });
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED writing the IsConnectOnStart property to the service!");
            }
        }

        /// <summary>
        /// Shows the editor for a new entry and adds the dialog's result to the local list only,
        /// without a service call.
        /// </summary>
        private void ExecuteAddEntry(object o)
        {
            var dlg = new EditorDialog(Application.Current.MainWindow, "Neuer Eintrag", false, null);
            var dlgResult = dlg.ShowDialog();

            if (dlgResult == null || !dlgResult.Value)
            {
                return;
            }

            var model = dlg.GetResult();

            OrgDbInstances.Add(model);
        }

        /// <summary>
        /// After the dialog is confirmed, the dialog's result is not read; the list is reloaded
        /// from the service on a pool thread instead. Cancelling or closing the dialog returns
        /// without a reload.
        /// </summary>
        private async void ExecuteAddEntryAsync(object o)
        {
            var dlg = new EditorDialog(Application.Current.MainWindow, "Neuer Eintrag", false, null);
            var dlgResult = dlg.ShowDialog();

            if (dlgResult == null || !dlgResult.Value)
            {
                return;
            }

            await Task.Run(() =>
            {
                this.UpdateOrgDbInstaces();                
            });
        }

        /// <summary>
        /// Opens the editor on the selected instance and copies the edited values field by field
        /// into the matching model, so the same object stays in the list and stays selected.
        /// </summary>
        private void ExecuteModifyEntry(object o)
        {
            var editorDialog = new EditorDialog(Application.Current.MainWindow, "Eintrag ändern", true, SelectedOrgDbInstance);

            var dlgResult = editorDialog.ShowDialog();
            if(dlgResult == null || dlgResult.Value != true)
            {
                return;
            }

            var instance = editorDialog.GetResult();

            // First throws InvalidOperationException if no listed instance has the returned
            // UniqueId; nothing in this method catches it.
            var orgDbInstance = OrgDbInstances.First(x => x.UniqueId == instance.UniqueId);
            orgDbInstance.IsDisabled = instance.IsDisabled;
            orgDbInstance.Name = instance.Name;
            orgDbInstance.OdbPath = instance.OdbPath;
            orgDbInstance.Oid = instance.Oid;
            orgDbInstance.ServerVersion = instance.ServerVersion;
            orgDbInstance.UniqueId = instance.UniqueId;
        }

        /// <summary>
        /// Asks for confirmation, then removes the entry from the service; the local list changes
        /// only when the service reports OK, and every other code produces an error box.
        /// </summary>
        private void ExecuteDeleteEntry(object o)
        {
            var message = string.Format(Resources.Warning_DeleteEntry, SelectedOrgDbInstance.Name);
            message += Environment.NewLine;
            message += Resources.Warning_CannotBeUndone;

            if (MessageBox.Show(Application.Current.MainWindow, message, Resources.Label_DeleteEntry, MessageBoxButton.YesNo) != MessageBoxResult.Yes)
            {
                return;
            }
            // Starts as OK, so if the service call itself throws, the logged code is OK rather
            // than a service result.
            var result = ServiceConnectErrorCode.OK;
            try
            {
                result = CurrentConnector.RemoveOrgDbInstance(new OrgDbInstance(SelectedOrgDbInstance));
                switch (result)
                {
                    case ServiceConnectErrorCode.ODB_EXISTS:
                        message = string.Format(Resources.Error_DuplicateName, SelectedOrgDbInstance.Name);
                        break;
                    case ServiceConnectErrorCode.OK:
                        OrgDbInstances.Remove(SelectedOrgDbInstance);
                        return;
                    default:
                        message = Resources.Error_FailedDelete;
                        break;
                }
                MessageBox.Show(Application.Current.MainWindow, message, Resources.Label_ErrorOccured, MessageBoxButton.OK);
            }
            catch(Exception e)
            {
                _logger.Error(e, "FAILED deleting an ODB entry: {0}!", result);
                MessageBox.Show(Application.Current.MainWindow, Resources.Error_FailedDelete, Resources.Label_ErrorOccured, MessageBoxButton.OK);
            }
        }
        /// <summary>
        /// Sends the authentication on a pool thread while IsBusy is set. A non-OK or null result
        /// goes to HandleConnectError from that worker thread. Exceptions from the worker surface
        /// at the await and are sorted by type below, with the more specific WCF types caught
        /// first. A TimeoutException is swallowed without a message.
        /// </summary>
        private async void ExecuteConnectCommand(object arg)
        {
            IsBusy = true;
            _logger.Debug("--> ExecuteConnectCommand()...");
            try
            {
                await Task.Run(() =>
                {
                    var importResult = CurrentConnector.Authenticate(CustomerId, AuthenticationToken);
                    if (importResult == null || importResult.ReasonCode != ServiceConnectErrorCode.OK)
                    {
                        HandleConnectError(importResult);
                    }
                });
                _logger.Debug("--> ExecuteConnectCommand()...Done!");
            }
            catch (EndpointNotFoundException)
            {
                _logger.Error("Connection to portal service failed - no endpoint!");
                Messages = Resources.Error_ServiceDown;
            }
            catch (ProtocolException)
            {
                _logger.Warn("FAILED connecting to the portal due to a ProtocolException!");
                Messages = Resources.Error_ServiceDown;
            }
            catch (CommunicationObjectFaultedException e)
            {
                _logger.Error(e, "Connection to portal service failed!");
                Messages = Resources.Message_CommunicationObjectFaulted;
            }
            catch(TimeoutException)
            {
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED sending the Authenticate command!");
                Messages = Resources.Message_UnknownError;
            }
            finally
            {
                IsBusy = false;
            }
        }

        /// <summary>
        /// Any error from Disconnect, including resolving the connector, is swallowed inside the
        /// worker. The outer handlers show the service-down message and schedule a heartbeat two
        /// seconds later.
        /// </summary>
        private async void ExecuteDisconnectCommand(object o)
        {
            _logger.Debug("--> ExecuteDisconnectCommand()...");
            IsBusy = true;
            try
            {
                await Task.Run(() =>
                {
                    try
                    {
                        CurrentConnector.Disconnect();
                    }
                    catch
                    {
                        // do not display any error
                    }
                });
            }
            catch (EndpointNotFoundException)
            {
                Messages = Resources.Error_ServiceDown;
                StartHeartbeat();
            }
            catch (CommunicationException)
            {
                Messages = Resources.Error_ServiceDown;
                StartHeartbeat();
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED disconnecting from the service!");
                Messages = Resources.Error_ServiceDown;
                StartHeartbeat();
            }
            finally
            {
                IsBusy = false;
            }
        }

        /// <summary>
        /// Runs on the UI thread. The parameter decides the lock state, and the local model changes
        /// before the service call, so a failing call leaves the new state shown locally while the
        /// error is only logged.
        /// </summary>
        private void ExecuteLockOrgDbEntry(object o)
        {
            IsBusy = true;

            var model = SelectedOrgDbInstance;

            bool? result = false;
            try
            {
                // Convert.ToBoolean gives false for null, parses "True" or "False" strings and
                // throws for other text, which leaves the result false.
                result = Convert.ToBoolean(o);
            }
            catch { }

            model.IsDisabled = result ?? false;
            try
            {
                CurrentConnector.LockOrgDbInstance(model.UniqueId, model.IsDisabled);
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED saving the modified entry!");
            }
            finally
            {

                IsBusy = false;
            }
        }

        private void ExecuteRegisterDomainCommand(object o)
        {
        }

        /// <summary>
        /// Sends the token, customer id and connect-on-start flag to the service on a worker
        /// thread, then evaluates the result on the UI thread.
        /// </summary>
        private async void ExecuteSaveSettingsCommand(object o)
        {
            _logger.Debug("--> ExecuteTestAuthenticationCommand()...");
            try
            {
                Messages = Resources.Message_SaveSettings;
                await Task.Factory.StartNew(() =>
                {
                    var portalConnParameters = new ServiceProperties()
                              {
                                  AuthToken = AuthenticationToken,
                                  CustomerId = CustomerId
                              };
                    portalConnParameters.IsConnectOnStart = IsConnectOnStart ?? false;
                    var result = CurrentConnector.SetProperties(portalConnParameters);

                    Dispatcher.Invoke(() =>
                    {
                        switch (result)
                        {
                            case ServiceConnectErrorCode.OK:
                                // Updating the shadows makes the values count as saved, which
                                // disables Save until the next edit.
                                AuthenticationTokenShadow = AuthenticationToken;
                                CustomerIdShadow = CustomerId;
                                Messages = Resources.Message_SaveSettings + Resources.Message_Successful;
                                break;
                            default:
                                Messages = Resources.Message_InternalError;
                                break;
                        }
                    });
                });
            }
            catch (Exception e)
            {
                Messages = Resources.Error_FailedSavingSettings;
                HandleServiceError(e);
            }
        }

        private void ExecuteShowEditor(object arg)
        {
        }

        /// <summary>
        /// Runs synchronously on the UI thread, so the window waits for the service reply. Results
        /// are appended to the "testing" message already set.
        /// </summary>
        private void ExecuteTestAuthenticationCommand(object o)
        {
            _logger.Debug("--> ExecuteTestAuthenticationCommand()...");
            Messages = Resources.Message_TestingAuthentication;
            try
            {
                // A reply of another type becomes null through the as cast and is reported like a
                // missing reply.
                var reply = CurrentConnector.TestAuthenticate(CustomerId, AuthenticationToken) as InteractionResult;
                if (reply == null)
                {
                    _logger.Warn("TestAuthenticate returned null! Incompatible versions?");
                    Messages = CombineMessages(Resources.Message_UnexpectedResponse, Resources.Message_IncompatibleConnectorVersion, Resources.Message_InstallLatestVersion);
                    return;
                }

                // Only OK sets IsTestAuthenticationOk, which enables Save. A result value not
                // listed here leaves the testing message as it is.
                switch (reply.ConnectResult)
                {
                    case ServiceConnectResult.OK:
                        IsTestAuthenticationOk = true;
                        Messages += Resources.Message_Successful;
                        break;
                    case ServiceConnectResult.RESEND:
                        switch (reply.ConnectErrorCode)
                        {
                            case ServiceConnectErrorCode.TDA_NET_ERROR:
                                _logger.Warn(string.Format("TestAuthenticate returned error code '{0}'", reply.ConnectErrorCode));
                                Messages += CombineMessages(Resources.Message_Failed, Resources.Message_ServerDown, Resources.Message_TryAgainLater);
                                break;
                            default:
                                _logger.Warn(string.Format("TestAuthenticate returned error code '{0}'. Incompatible versions?", reply.ConnectErrorCode));
                                Messages += CombineMessages(Resources.Message_Failed, Resources.Message_IncompatibleConnectorVersion, Resources.Message_InstallLatestVersion);
                                break;
                        }
                        break;
                    case ServiceConnectResult.TOKEN_DENIED:
                        Messages += CombineMessages(Resources.Message_WasDenied, Resources.Message_TokenNotAccepted);
                        break;
                }
            }
            catch (Exception e)
            {
                Messages = CombineMessages(Resources.Message_Failed, e.Message);
                _logger.Error(e, "Failed testing the authentication with the remote service!");
            }
        }

        private void ExecuteUnregisterDomainCommand(object o)
        {
        }

        /// <summary>
        /// Runs on a thread-pool thread. It replaces the connector without checking the channel
        /// state, probes it with IsAlive, and reloads all data only if the probe succeeds. A
        /// throwing probe counts as not alive.
        /// </summary>
        private void HeartbeatCallback(object state)
        {
            try
            {
                _logger.Debug("Restarting current interaction service connector...");
                _currentConnector = InitializeCurrentConnector();
                var isAlive = false;
                try
                {
                    isAlive = _currentConnector.IsAlive();
                }
                catch
                {
                }
                if (isAlive)
                {
                    InitializeFromService();
                }
                else
                {
                    // Closing the dead connector re-arms the heartbeat for one second, so probing
                    // repeats while the service stays unreachable.
                    CloseCurrentConnector();
                }
            }
            catch (EndpointNotFoundException)
            {
                _logger.Debug("Endpoint not found - the service apears to be down.");
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED heartbeat callback!");
            }
        }

        /// <summary>
        /// Resolves a new connector from the scope and subscribes to its Faulted and Closed events;
        /// the resolved object must also be an ICommunicationObject, or the cast throws.
        /// </summary>
        private IInteractionService InitializeCurrentConnector()
        {
            _logger.Debug("Creating the interaction service connector.");
            var connector = Scope.Resolve<IInteractionService>();
            var communicationObject = (ICommunicationObject)connector;
            communicationObject.Faulted += CurrentConnectorOnFaulted;
            communicationObject.Closed += CurrentConnectorOnClosed;
            OnPropertyChanged(nameof(IsInteractionChannelConnected));
            OnPropertyChanged(nameof(IsPoolInfoTabEnabled));
            return connector;
        }

        /// <summary>
        /// Probes the service first and returns quietly if IsAlive is false. Otherwise it starts
        /// the four refresh tasks without waiting for them, so this method returns before any data
        /// arrives.
        /// </summary>
        public void InitializeFromService()
        {
            _logger.Debug("Initializing from the service...");
            try
            {
                if(!CurrentConnector.IsAlive())
                {
                    return;
                }
                // The four refreshes run in parallel on pool threads; each one catches and logs
                // its own errors, so a failing refresh does not stop the others.
                var tasks = new[]
                            {
                                new Task(UpdateProperties),
                                new Task(UpdateCapabilities),
                                new Task(UpdateDomains),
                                new Task(UpdateOrgDbInstaces)
                            };
                foreach (var task in tasks)
                {
                    task.Start();
                }
            }
            catch (EndpointNotFoundException)
            {
                Messages = Resources.Error_ServiceDown;
            }
            catch (Exception e)
            {
                _logger.Error(e, "Initialization failed!");
                Messages = e.InnerException?.Message ?? e.Message;
            }
            finally
            {
                OnPropertyChanged(nameof(IsInteractionChannelConnected));
                OnPropertyChanged(nameof(IsPoolInfoTabEnabled));
            }
        }

        /// <summary>
        /// Turns a failed authentication result into a status message; depending on the case it
        /// replaces Messages or appends to it.
        /// </summary>
        private void HandleConnectError(IDataConnectResult result)
        {
            if (result == null)
            {
                Messages = Resources.Message_UnknownError;
                return;
            }

            _logger.Warn(string.Format("Handle error code: '{0}'", result.ReasonCode));
            // The branch is chosen by ResultValue and then by ReasonCode. Example: RESEND with
            // TDA_NET_ERROR shows the portal-down text; RESEND with a reason code not listed
            // leaves Messages unchanged.
            switch (result.ResultValue)
            {
                case ServiceConnectResult.TOKEN_DENIED:
                    switch (result.ReasonCode)
                    {
                        case ServiceConnectErrorCode.API_KEY_NOT_FOUND:
                            Messages += CombineMessages(Resources.Message_WasDenied, Resources.Message_IncompatibleConnectorVersion);
                            break;
                        default:
                            Messages = Resources.Message_WasDenied;
                            break;
                    }
                    break;
                case ServiceConnectResult.RESEND:
                    switch (result.ReasonCode)
                    {
                        case ServiceConnectErrorCode.INTERNAL_ERROR:
                            Messages = Resources.Message_InternalError;
                            break;
                        case ServiceConnectErrorCode.TDA_NET_ERROR:
                            Messages = Resources.Message_PortalDown;
                            break;
                        case ServiceConnectErrorCode.API_KEY_NOT_FOUND:
                            Messages += CombineMessages(Resources.Message_Failed, Resources.Message_IncompatibleConnectorVersion);
                            break;
                    }
                    break;
                // Leaves Messages unchanged for this result.
                case ServiceConnectResult.INCOMPATIBLE_VERSIONS:
                    break;
                default:
                    Messages = Resources.Message_UnknownErrorAdmin;
                    break;
            }
        }

        /// <summary>
        /// Matches exact types only. A CommunicationException subclass other than
        /// EndpointNotFoundException, such as ProtocolException, falls into the internal-error
        /// branch.
        /// </summary>
        private void HandleServiceError(Exception ex)
        {
            var type = ex.GetType();
            // do action depending on kind of exception
            if (type == typeof(EndpointNotFoundException))
            {
                Messages += Environment.NewLine + Resources.Error_ServiceDown;
                _logger.Warn("FAILED connecting to the service: endpoint not found!");
            }
            else if (type == typeof(CommunicationException))
            {
                Messages += Environment.NewLine + Resources.Error_ServiceDown;
                _logger.Warn(ex, "FAILED connecting to the service: communication error!");
            }
            else
            {
                Messages += Environment.NewLine + Resources.Message_InternalError;
                _logger.Error(ex, "Failed testing the authentication with the remote service!");
            }
        }

        /// <summary>
        /// Runs on a timer thread. Clearing Messages goes through the setter, which arms the timer
        /// again, so this callback runs again ten seconds later with empty text.
        /// </summary>
        private void MessageFadeOutTimerCallback(object state)
        {
            Messages = "";
        }

        /// <summary>
        /// Schedules a single heartbeat two seconds from now; calling it again before it fires
        /// moves the due time.
        /// </summary>
        private void StartHeartbeat()
        {
            _heartbeatTimer.Change(2000, Timeout.Infinite);
        }
    }
}
