/*
 * Main ribbon window of a task manager add-on: it loads tasks from a database, shows them in a
 * grid with detail panes, and checks for due reminders on timers. The database constructor opens a
 * separate session and runs the license and add-on version checks on a background task. It then
 * returns to the UI thread to call Initialize. Initialize builds the repositories, reads the
 * user's timer periods and reminder settings, wires the detail controls, data providers and
 * filter, loads the tasks and the saved layout profile, and starts the timers. When Initialize
 * fails, the UI is disabled, an error bar is shown, and up to three retries are scheduled with
 * growing delays. Every step after InitializeRepositories depends on the repository fields it
 * fills.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Resources;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Hardcodet.Wpf.TaskbarNotification;
using log4net;
using System.Windows.Threading;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Gui.Library.TelerikHelperClasses;
using braraVio.Interop.DbServer;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Repository;
using Telerik.Windows.Controls;
using Telerik.Windows.Data;
using Telerik.Windows.Persistence.Services;
using Telerik.Windows.Persistence.Storage;
using TabbedComboBoxControl;
using System.Windows.Controls.Primitives;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    public partial class MainWindow : System.Windows.Controls.Ribbon.RibbonWindow
    {
        /// <summary>
        /// Set to true only at the end of InitializeRepositories, after every repository has been
        /// created. CheckInitialized reads it, and so does the constructor's catch block when it
        /// decides whether to shut down.
        /// </summary>
        private bool _initialized;
        private TaskAccessProvider _taskRepository;
        private IAlarmRepository _alarmRepository;
        private IPersistVarRepository _persistVarRepository;
        private IUserRepository _userRepository;
        private IUserPropertyRepository _userPropertyRepository;
        private ITaskTemplateRepository _taskTemplateRepository;
        private IRecordLinkService _recordLinkService;
        /// <summary>
        /// The database constructor replaces this with a separate session when NewSession succeeds.
        /// If NewSession throws, the session that was passed in is kept.
        /// </summary>
        private readonly Interop.DbServer.Database _database;
        private readonly Interop.Data.Application _data;
        private dynamic _orgOlscSync;
        private ObservableCollection<IAbstractTask> _currentTasks;
        private const double SaveProfileTimeout = 1000;
        private DispatcherTimer _timerRefreshTasks;
        private DispatcherTimer _timerReminderCheck;
        private DispatcherTimer _saveProfileTimer;
        /// <summary>
        /// Refresh interval in minutes, read from a private user property in GetTimerPeriods. With
        /// a value of 0 the refresh timer is created but never started.
        /// </summary>
        private int _refreshPeriod = 5;
        /// <summary>
        /// Reminder check interval in minutes, with the same override and zero rule as
        /// _refreshPeriod.
        /// </summary>
        private int _reminderCheckPeriod = 2;
        /// <summary>
        /// _filter is bound to the ribbon and status bar and drives the task grid. _remindFilter is
        /// not bound to any control and selects only the current user's tasks that are due for a
        /// reminder.
        /// </summary>
        private Filter _filter;
        private Filter _remindFilter;

        private Thread _thread;

        private TaskbarIcon _notifyIcon;
        private IList<IAbstractTask> _lastUnReadTasks;
        private RemindWindow _remindWindow;
        /// <summary>
        /// Time of the last reminder check, loaded from a user property in InitializeReminder. If
        /// no such property exists, the current time is used.
        /// </summary>
        private DateTime? _reminderLastCheck;
        private const string ReminderLastCheckPropertyName = "OSTM_ReminderLastCheck";
        private const string ReminderCheckPeriodPropertyName = "OSTM_ReminderCheckPeriod";
        private const string ReminderLocationPropertyName = "OSTM_ReminderLocation";
        private const string OneNoteTableIdentifier = "OneNoteApplication";
        private OneNoteTasks _oneNoteTasks;
        private WindowLocationEnum _reminderLocation;

        // buffering datagrid settings
        private readonly IsolatedStorageProvider _dataGridTasksSettings = new IsolatedStorageProvider();

        private CompositeFilterDescriptor _compositeDescriptor;
        private FilterDescriptor _descriptorSubject;
        private bool _updateProgress;
        /// <summary>
        /// Counts failed Initialize attempts. Each retry delay is this count multiplied by
        /// RetryInitTimeout seconds, and no retry is scheduled once the count reaches 3.
        /// </summary>
        private int _failedInitCount = 0;
        private const int RetryInitTimeout = 5; // seconds

        private readonly Grid _layoutRoot = new Grid();
       
        public event EventHandler<EventArgs> InitializationCompleted;

        public event EventHandler<EventArgs> CloseRequested;

        private bool _profileLoaded = false;
        private ProfileEnum _currentProfile;
        
        private IList<Category> _categoryFilterList;

        /// <summary>
        /// The work is split across threads: the session setup runs synchronously, the license and
        /// version checks run on a thread-pool task, and Initialize runs on the UI thread through
        /// the dispatcher.
        /// </summary>
        public MainWindow(Interop.DbServer.Database database, Interop.Data.Application data)
        {
            try
            {
                InitializeComponent();
                InitializeNotifyIcon();
                _database = database;
                _data = data;

                stiInfo.Content = " ** ";

                try
                {
                    // A database opened with administration rights only allows a session without
                    // the reconnect option. The status bar marker shows which kind of session is
                    // in use.
                    if (_database.OpenOptions.HasFlag(OrgDbOpenEnum.Administration))
                    {
                        // if database is opened with special rights (administration) session options are restricted to None
                        _database = database.NewSession(OrgDbNewSessionEnum.None);
                        stiInfo.Content = " * ";
                        Logger.Warn("Application working with new database session without reconnect option because database opened with administration rights.");
                    }
                    else
                    {
                        _database = database.NewSession(OrgDbNewSessionEnum.ReconnectOption);
                        stiInfo.Content = "";
                        Logger.Debug("Application working with new database session and reconnect option.");
                    }

                    // Applied to whichever session ended up in _database, so every repository
                    // created later can see records of all tenants.
                    _database.Tables.ShowRecordsForAllTenants = true;
                }
                catch (Exception ex)
                {
                    // Assignment to _database already happened above, so the task manager carries
                    // on with the session it was given.
                    Logger.Error("Could not create own database session, use main database session.", ex);
                    //don't show it to the user, which does not have any idea, what to do with it
                }

                // This dialog stays up until Initialize hides it, on both its success and failure
                // paths.
                LoadDialog.ShowHandlerDialog(Strings.Message_LoadingTaskManager);
                
                // CheckLicense reads the new session in _database, while CheckAddOnVersion reads
                // the database object that was passed in.
                var threadTask = System.Threading.Tasks.Task.Factory.StartNew(() =>
                {
                    InitializeLocalization();
                    if (!CheckLicense(_database))
                    {
                        // Throwing faults the task, so the continuation sees a non-null Exception
                        // and shows the error window rather than initializing.
                        throw new ApplicationException(Strings.Exception_NoLicense);
                    }

                    if (!CheckAddOnVersion(database))
                    {
                        throw new ApplicationException(Strings.Exception_DatedVersion);
                    }

                    return true;
                });

                // this is necessary because we cannot modify controls in other (the gui) thread!
                threadTask.ContinueWith(x =>
                {
                    // we don't care about the result, but we have to access it, otherwise 
                    // an unobserved task exception will be thrown
                    // we don't need to _use_ the result
                    
                    AggregateException exception = x.Exception;
                    
                    // The continuation runs off the UI thread, so both the error window and
                    // Initialize are queued onto the window's dispatcher.
                    this.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        try
                        {
                            // If either check failed, or the task threw for any other reason, the
                            // window closes instead of initializing.
                            if (exception != null)
                            {
                                ErrorWindow.ShowErrorWindow(exception);
                                this.Close();
                            }
                            else
                            {
                                Initialize();
                            }
                        }
                        catch (Exception ex)
                        {
                            ErrorWindow.ShowErrorWindow(ex);
                            this.Close();
                        }

                    }));

                    var result = x.Result;
                });
            }
            catch (Exception ex)
            {
                Logger.Error("Exception in MainWindow constructor:", ex);
                ErrorWindow.ShowErrorWindow(ex);

                // _initialized is set only inside Initialize, which this constructor only
                // schedules. A failure here therefore ends the application instead of leaving an
                // empty window open.
                if (!_initialized)
                {
                    Shutdown(); // close TaskManager to prevent TaskManager from staying open but unusable
				}
            }
        }

        /// <summary>
        /// Runs every setup step directly on the calling thread, without creating a session or
        /// checking the license and version. Exceptions are logged and shown, but the application
        /// is not shut down.
        /// </summary>
        public MainWindow()
        {
            try
            {
                InitializeComponent();
                InitializeNotifyIcon();
                InitializeLocalization();
                GetTimerPeriods();
                Initialize();
                StartTimers();

                LoadProfile(ProfileEnum.Normal);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception in MainWindow constructor:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void InitializeLocalization()
        {
            if (Logger.IsInfoEnabled)
            {
                Logger.Info("Initialize Localization");
            }

            CultureInfo culture = null;
            if (culture != null)
            {
				Thread.CurrentThread.CurrentCulture = culture;
			}
            // The UI culture is set equal to the thread's current culture, so culture-dependent
            // lookups and formatting use one language.
            Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture;


            if (FrameworkElement.LanguageProperty == null)
            {
                FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement), new FrameworkPropertyMetadata(System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)));
            }

            if (Logger.IsInfoEnabled)
            {
                Logger.Info("Localization initialized");
            }
        }

        /// <summary>
        /// The record link service is created only when application data was supplied. Otherwise
        /// null is passed on to the task repository. Any exception is logged as fatal and rethrown,
        /// which leaves _initialized false and sends Initialize into its retry path.
        /// </summary>
        private void InitializeRepositories()
        {
            if (Logger.IsInfoEnabled)
            {
                Logger.Info("Initialize Repositories");
            }

            try
            {
                if (_data != null)
                {
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Create DbRecordLinkService");
                    }
                    _recordLinkService = new DbRecordLinkService(_data);
                }

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbUserRepository");
                }
                _userRepository = new DbUserRepository(_database);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbServerTaskRepository");
                }
                // The server task repository is wrapped in a TaskAccessProvider together with the
                // user repository, and the rest of the window uses that wrapper.
                _taskRepository = new TaskAccessProvider(new DbServerTaskRepository(_database, _recordLinkService), _userRepository);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbAlarmRepository");
                }
                _alarmRepository = new DbAlarmRepository(_database, _data);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbPersistVarRepository");
                }
                _persistVarRepository = new DbPersistVarRepository(_database);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbUserPropertyRepository");
                }
                _userPropertyRepository = new DbUserPropertyRepository(_database);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Create DbUserRepository");
                }
                _taskTemplateRepository = new DbTaskTemplateRepository(_database);

                _initialized = true;

                if (Logger.IsInfoEnabled)
                {
                    Logger.Info("TaskManager was successfully initialized.");
                }
            }
            catch (Exception ex)
            {
                Logger.Fatal("Exception occured at initializing repositories:", ex);
                throw;
            }

            if (Logger.IsInfoEnabled)
            {
                Logger.Info("Repositories initialized");
            }
        }

        private void CheckInitialized()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("CheckInitialized: initialized = {0}", _initialized);
            }

            if (!_initialized)
            {
                throw new InvalidOperationException("TaskManager is not initialized.");
            }
        }

        private bool CheckLicense(Interop.DbServer.Database database)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry CheckLicense");
            }

            // Only the first three characters of the server version are compared. For example,
            // "5.1.3" becomes "5.1", which sorts below "5.2" and falls through to the license
            // check, while "6.0.1" becomes "6.0" and passes at once. A version string shorter than
            // three characters makes Substring throw, which faults the background check.
            string dbVersion = database.ServerVersion.Substring(0, 3);
            if (Logger.IsInfoEnabled)
            {
                Logger.InfoFormat("Check LicenseNumber \"{0}\" with Server Version \"{1}\".", database.License, dbVersion);
            }

            if (string.Compare(dbVersion, "5.2") >= 0)
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.Info("Server Version is greater or equal than 5.2, no license required.");
                }
                return true;
            }

            // Only the first license is inspected, and either of the two features is enough.
            if (database.Licenses[0].HasFeature("OSTM") || database.Licenses[0].HasFeature("ORG60"))
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.Info("Server Version is smaller than 5.2 and has valid license");
                }
                return true;
            }

            Logger.Warn("TaskManager has no valid license");
            
            return false;
        }

        private bool CheckAddOnVersion(Interop.DbServer.Database database)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry CheckAddOnVersion");
            }

            try
            {
                // The installed version is read from a database property and compared component by
                // component. For example, a stored 2.1 meets a requirement of 2.0.5 because the
                // minor part 1 beats 0. A missing property, a null value or an unparseable string
                // lands in the catch block and counts as not installed.
                var requiredVersion = new Version(Definitions.RequiredTaskManagersVersionInDb);
                var currentVersion = new Version(database.Properties[Definitions.VersionPromertyName].Value.ToString());
                if (currentVersion >= requiredVersion)
                {
                    return true;
                }
            }
            catch
            {
                Logger.Warn("TaskManager is not installed in database.");
                return false;
            }

            Logger.Warn("TaskManagers version in database is smaller than required.");
            return false;
        }


        /// <summary>
        /// A property that is absent leaves the field default in place. A non-numeric value makes
        /// Convert.ToInt32 throw, and the exception is logged and rethrown to the caller.
        /// </summary>
        private void GetTimerPeriods()
        {
            object property = null;

            try
            {
                property = _userPropertyRepository.GetPrivateUserProperty(Definitions.PropNameTasksRefreshPeriod);
                if (property != null)
                    _refreshPeriod = Convert.ToInt32(property);

                property = _userPropertyRepository.GetPrivateUserProperty(Definitions.PropNameReminderCheckPeriod);
                if (property != null)
                    _reminderCheckPeriod = Convert.ToInt32(property);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception as GetTimerPeriods()", ex);
                throw;
            }
        }

        /// <summary>
        /// Both timers are DispatcherTimers, so their Tick handlers run on the UI thread and can
        /// touch controls directly. The intervals are in minutes.
        /// </summary>
        private void StartTimers()
        {
            // Timer for refreshing tasks
            _timerRefreshTasks = new DispatcherTimer();
            _timerRefreshTasks.Interval = TimeSpan.FromMinutes(_refreshPeriod);
            _timerRefreshTasks.Tick += timerRefreshTasks_Tick;
            if (_refreshPeriod > 0)
                _timerRefreshTasks.Start();

            // Timer for checking current alarms.
            _timerReminderCheck = new DispatcherTimer();
            _timerReminderCheck.Interval = TimeSpan.FromMinutes(_reminderCheckPeriod);
            _timerReminderCheck.Tick += timerReminderCheck_Tick;
            if (_reminderCheckPeriod > 0)
                _timerReminderCheck.Start();
        }

        /// <summary>
        /// A refresh is skipped while the grid shows another user's tasks, or while the selected
        /// task is new or has unsaved changes, so a timed reload never discards edits in progress.
        /// Errors are shown, but the timer keeps running.
        /// </summary>
        private void timerRefreshTasks_Tick(object sender, EventArgs e)
        {
            try
            {
                // check if tasks of other User are shown
                if (!_filter.ShowForResponsibleUser.Equals(_userRepository.GetCurrentUser()))
                {
                    return;
                }
                
                // don't refresh when user has unsaved data
                if (CurrentTask != null)
                {
                    if (CurrentTask.IsNew || CurrentTask.IsDirty)
                    {
                        return;
                    }
                }

                // The refresh runs first so that NotifyAboutNewTasks works on the freshly loaded
                // tasks.
                RefreshTasks(true);
                NotifyAboutNewTasks();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at timerRefreshTasks_Tick:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void timerReminderCheck_Tick(object sender, EventArgs e)
        {
            try
            {
                ReminderCheck();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at timerReminderCheck_Tick: ", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void InitializeReminder()
        {
            // The stored location is compared without regard to case. For example, "FIXED" gives
            // Fixed, while any other value such as "Docked", or a missing property, gives Normal.
            object obj = _userPropertyRepository.GetPrivateUserProperty(ReminderLocationPropertyName);
            if (obj == null)
            {
                _reminderLocation = WindowLocationEnum.Normal;
            }
            else
            {
                _reminderLocation = obj.ToString().ToLower() == WindowLocationEnum.Fixed.ToString().ToLower() ? WindowLocationEnum.Fixed : WindowLocationEnum.Normal;
            }

            // The as cast yields null for any stored value that is not a boxed DateTime, and in
            // that case the current time is used.
            _reminderLastCheck = _userPropertyRepository.GetPrivateUserProperty(ReminderLastCheckPropertyName) as DateTime?;
            if (!_reminderLastCheck.HasValue)
            {
                _reminderLastCheck = DateTime.Now;
            }
        }

	    /// <summary>
	    /// The full and compact detail controls receive the same repositories. Their DataContext
	    /// stays null until a task is selected. Only the full control's refresh request and the
	    /// alarm control's save request are handled here.
	    /// </summary>
	    private void InitializeUserControls()
	    {
			TaskDetails.Initialize(_taskRepository, _alarmRepository, _userRepository, _recordLinkService, _taskTemplateRepository);
		    TaskDetails.DataContext = null;
			TaskDetails.RefreshTasksRequested += TaskDetails_RefreshTasksRequested;


			TaskDetailsCompact.Initialize(_taskRepository, _alarmRepository, _userRepository, _recordLinkService, _taskTemplateRepository);
		    TaskDetailsCompact.DataContext = null;

			AlarmDetails.Initialize(_alarmRepository);
		    AlarmDetails.DataContext = null;
			AlarmDetails.SaveTaskRequested += AlarmDetails_SaveTaskRequested;
		}

	    /// <summary>
	    /// The XAML ObjectDataProvider resources are pointed at repository instances and method
	    /// names at run time. InitialLoad runs each query immediately, so this must come after
	    /// InitializeRepositories.
	    /// </summary>
	    private void InitializeProviders()
	    {
		    // Initialize active ObjectDataProvider.
		    ObjectDataProvider objProvider = (ObjectDataProvider) Resources["ActiveUserProvider"];
			objProvider.ObjectInstance = _userRepository;
			objProvider.MethodName = "GetActiveUsers";
			objProvider.InitialLoad();

		    // Initialize inactive ObjectDataProvider.
			objProvider = (ObjectDataProvider) Resources["InactiveUserProvider"];
			objProvider.ObjectInstance = _userRepository;
			objProvider.MethodName = "GetInactiveUsers";
			objProvider.InitialLoad();

		    // Initialize group ObjectDataProvider.
			objProvider = (ObjectDataProvider) Resources["GroupProvider"];
			objProvider.ObjectInstance = _userRepository;
			objProvider.MethodName = "GetGroups";
			objProvider.InitialLoad();

		    // Initialize taskTemplate ObjectDataProvider.
			objProvider = (ObjectDataProvider) Resources["TaskTemplateProvider"];
			objProvider.ObjectInstance = _taskTemplateRepository;
			objProvider.MethodName = "GetTaskTemplates";
			objProvider.InitialLoad();
		}

	    private void InitializeFilter()
	    {
		    if (Logger.IsDebugEnabled)
		    {
			    Logger.Debug("Create and bind filter.");
		    }
		    // The filter starts on the current user and is then overwritten by any saved settings.
		    // It becomes the DataContext of the upcoming-task menu items, the status bar items and
		    // the filter controls, so those bindings update together.
		    _filter = new Filter {ShowForResponsibleUser = _userRepository.GetCurrentUser()};
		    _filter.LoadFilterSettings();
		    mnuShowUpcomingAll.DataContext = _filter;
		    mnuShowUpcomingToday.DataContext = _filter;
		    mnuShowUpcomingWeek.DataContext = _filter;
		    mnuShowUpcomingMonth.DataContext = _filter;
		    mnuShowUpcomingUserDef.DataContext = _filter;
		    txtUserDefUpcomingTasks.DataContext = _filter;

		    stiUser.Content = _userRepository.GetCurrentUser().Name;

		    stiUpcomingTasksSeparator.DataContext = _filter;
		    stiUpcomingTasksUntil.DataContext = _filter;

		    stiCategoryFilter.DataContext = _filter;
		    stiCategoryFilterLabel.DataContext = _filter;
		    stiCategoryFilterSeparator.DataContext = _filter;

		    filterUserTasks.DataContext = _filter;
		    filterGroupTasks.DataContext = _filter;
		    filterDelegatedTasks.DataContext = _filter;
		    filterCompletedTasks.DataContext = _filter;
		    
		    tabbedBoxFilterResponsible.DataContext = _filter;

		    categoryFilter.DataContext = _filter;
		    CategoryFilterList = CategoryFilterItemsSource();
		    _filter.FilterChanged += _filter_FilterChanged;
		    _filter.FilterChanging += _filter_FilterChanging;

		    // The reminder filter always targets the current user, whatever the main filter is
		    // showing.
		    _remindFilter = new Filter {ShowForResponsibleUser = _userRepository.GetCurrentUser(), ShowRemindTasksOnly = true, ReminderCheckPeriod = GetReminderCheckPeriod()};
	    }

		/// <summary>
		/// The order matters: repositories first, then the user properties and controls that read
		/// them, then the task load, the reminder setup and the timers, and finally the saved
		/// profile. Only on success are the main controls enabled and InitializationCompleted
		/// raised.
		/// </summary>
		private void Initialize()
        {
            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Initialize()");
                }

                
                // normally bound to data context of task details which is not present at that point
                ErrorBarExceptionText.DataContext = null;
                ErrorBarCriticalExceptionText.DataContext = null;

                InitializeRepositories();

                GetTimerPeriods();

                InitializeReminder();

                InitializeUserControls();

                InitializeProviders();

                InitializeFilter();

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Load tasks.");
                }
                // Don't move it in InitializeProviders -> XAML SOURCEPROVIDER!
                ServiceProvider.RegisterPersistenceProvider<ICustomPropertyProvider>(typeof(RadGridView), new GridViewCustomPropertyProvider());
                RefreshTasks(true);

                // Problems the alarm repository collected while it was being created are shown
                // after the task load, without aborting initialization.
                if (_alarmRepository.RepositoryCreationExceptions.Count > 0)
                {
                    ShowRepositoryCreationExceptions();
                }
                // The invalid-alarms button stays visible only when there are invalid alarms to
                // process.
                if (_alarmRepository.InvalidAlarms.Count > 0)
                {
                    ProcessInvalidAlarms();
                } 
                else
                {
                    InvalidAlarmsButton.Visibility = Visibility.Collapsed;
                }
                _alarmRepository.RefreshAlarms += _alarmRepository_RefreshAlarms;

                InitializeRemindControl();
                // Reselects the task saved in the application settings from the previous run.
                SelectLastSelectedTask(Properties.Settings.Default.SelectedTask);
                SetLastUnredTasks();

                StartTimers();

                // The saved profile name is parsed ignoring case. A value that does not name a
                // ProfileEnum member throws and takes the failure path.
                _currentProfile = (ProfileEnum)Enum.Parse(typeof(ProfileEnum), Properties.Settings.Default.Profile.ToString(), true);
                LoadProfile(_currentProfile);

                // Assigning the property its own value makes its setter run once with the value it
                // already has.
                CompactAlarmDetails = CompactAlarmDetails;

                LoadDialog.HideHandlerDialog();

                if (InitializationCompleted != null)
                {
                    InitializationCompleted(this, EventArgs.Empty);
                }

                Ribbon.IsEnabled = true;
                DataGridTasks.IsEnabled = true;
                TaskDetails.IsEnabled = true;
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at TaskManagerForm constructor:", ex);
                Ribbon.IsEnabled = false;
                DataGridTasks.IsEnabled = false;
                TaskDetails.IsEnabled = false;

                LoadDialog.HideHandlerDialog();
                
                ErrorBar error = new ErrorBar(ex, Strings.Label_Initialization, "Initialize");

                ErrorBarCriticalExceptionText.DataContext = error;

                // A hidden window is shown so that the critical error bar can be seen.
                if (this.Visibility == Visibility.Hidden || this.Visibility == Visibility.Collapsed)
                    this.Show();

                // Retries continue while fewer than three attempts have failed. The delays are 5,
                // 10 and 15 seconds, after which the error bar stays on screen.
                if (_failedInitCount < 3)
                {
                    RetryInitialization();
                }
            }
        }

        /// <summary>
        /// Two timers are created per retry: one fires Initialize once after the full delay, and
        /// the other updates the loading dialog every second. Both are stopped when the retry
        /// fires, and each call gets its own local counter.
        /// </summary>
        private void RetryInitialization()
        {
            var retryTimer = new DispatcherTimer();
            var countTimer = new DispatcherTimer(); // um count down im splash screen anzuzeigen
            int counter = 0;

            //progress increment to reach next retry scenario
            _failedInitCount++;

            // For example, after the second failure _failedInitCount is 2, so the retry fires
            // after 10 seconds.
            retryTimer.Interval = TimeSpan.FromSeconds(_failedInitCount * RetryInitTimeout);
            countTimer.Interval = TimeSpan.FromSeconds(1);

            retryTimer.Tick += (_, a) =>
            {
                retryTimer.Stop();
                countTimer.Stop();

                LoadDialog.ShowHandlerDialog(Strings.Message_LoadingTaskManager);
                Initialize();
            };

            countTimer.Tick += (_, a) =>
                {
                    // counter is incremented before the subtraction, so on a 5-second delay the
                    // dialog shows 4, 3, 2, 1 as the seconds pass.
                    LoadDialog.ShowHandlerDialog(string.Format(Strings.LoadDialog_TryingToInitializeInSeconds, ((_failedInitCount * RetryInitTimeout) - (++counter))));
                };

            countTimer.Start();
            retryTimer.Start();
        }

        /// <summary>
        /// Persists the current task and loads a new empty one with the given link assigned to it.
        /// </summary>
        /// <param name="link">Link to assign to the new task.</param>
        public void CreateNewTask(RecordLink link)
        {
            // The new task passes the current user to both constructor arguments, and its
            // PropertyChanged handler is attached before it is added to the collection.
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called CreateNewTask. Paramter: RecordLink {0}", link);
            }

            try
            {
                Model.User user = _userRepository.GetCurrentUser();
                Task task = new Task(user, user);
                task.PropertyChanged += newTask_PropertyChanged;
                
                if (link != null)
                {
                    task.LinkedRecord = link;
                }
                
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Add new task to current tasks.");
                }

                // If the detail row is collapsed to zero height, it is expanded to 200 so the new
                // task's fields are visible, and the toggle button image is updated to match.
                if (gridRowTaskDetailsHeight.Height.Value == 0)
                {
                    gridRowTaskDetailsHeight.Height = new GridLength(200);
                    SetShowHideTaskDetailsBtnImage();
                }
                // The task joins the bound collection before it becomes CurrentTask, so the
                // selection refers to an item the grid already holds.
                _currentTasks.Add(task);
                CurrentTask = task;

                // In the Small profile the full detail control is prepared, and in the Compact
                // profile the compact one is. In either case the task type becomes editable and
                // the subject gets focus, while the Normal profile changes neither.
                if (_currentProfile == ProfileEnum.Small)
                {
                    TaskDetails.cmbTaskType.IsEnabled = true;
                    TaskDetails.txtSubject.Focus();
                }
                else if (_currentProfile == ProfileEnum.Compact)
                {
                    TaskDetailsCompact.cmbTaskType.IsEnabled = true;
                    TaskDetailsCompact.txtSubject.Focus();
                }

                // Brings the window to the front, since this public method can be called while
                // another window is active. Exceptions are logged and rethrown to the caller.
                this.Activate();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at CreateNewTask:", ex);
                throw;
            }
        }
    }
}
