/*
 * Saves tasks on a background thread and then refreshes the grid through the Dispatcher. Before
 * the selection changes, it asks the user to save or discard edits. It also toggles the read
 * state, builds the category filter list, shows reminders in an embedded control or a separate
 * window, shows tray balloons for newly unread tasks, sizes the detail pane, and persists window
 * and grid settings. Most methods share _currentTasks, CurrentTask and the repositories.
 * CheckWriteTask hands dirty tasks to TaskInsertUpdate, and the reminder handlers call ShowTask
 * and RefreshTask with a filter built from the reminder's end date.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;
using System.Windows.Markup;
using System.Windows.Media.Imaging;
using Hardcodet.Wpf.TaskbarNotification;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;
using Telerik.Windows.Persistence;
using Telerik.Windows.Persistence.Storage;
using Telerik.Windows.PersistenceFramework;
using log4net;
using braraVio.AddOns.TaskManager.Gui.Library.Properties;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Model.Exceptions;
using braraVio.AddOns.TaskManager.Repository;
using ContextMenu = System.Windows.Controls.ContextMenu;


namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : System.Windows.Controls.Ribbon.RibbonWindow
    {
        #region Functions
        /// <summary>
        /// Runs task.Update on a thread-pool task and returns at once without waiting. Each
        /// exception type is reported inside that task, and the success flag it returns decides
        /// whether the continuation refreshes the grid.
        /// </summary>
        private void TaskInsertUpdate(IAbstractTask task)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry TaskInsertUpdate. Parameter: task {0}", task);
            }

            // Set only when Update returns without throwing; the task lambda returns it as its
            // result.
            bool noError = false;

            // Execute save action in new task and waiting for finished
            var taskInsertUpdate = System.Threading.Tasks.Task.Factory.StartNew(() =>
            {
                try
                {
                    // Held for the whole save and cleared in the continuation, whether the save
                    // succeeded or failed.
                    _updateProgress = true;
                    task.Update(_alarmRepository,
                        _taskRepository);
                    noError = true;
                }
                catch (TaskChangedByAnotherUserException e)
                {
                    Logger.WarnFormat("Task {0} changed by another user", task);
                    MessageBox.Show(e.Message, Strings.ApplicationTitle, MessageBoxButton.OK);
                }
                catch (TaskNotFoundException)
                {
                    Logger.WarnFormat("Task {0} not found", task);
                    MessageBox.Show(Strings.MsgBox_ChangesDiscarded, Strings.ApplicationTitle, MessageBoxButton.OK);
                    // After the user is told the changes are discarded, the whole task list is
                    // reloaded.
                    RefreshTasks();
                }
                catch (FieldContentDoesNotMatchConditionException e)
                {
                    Logger.WarnFormat("Task {0} field {1} content does not match condition: {2}", task, e.FieldName, e.Message);
                    MessageBox.Show(e.Message, Strings.ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
                catch (Exception e)
                {
                    // Any other failure is logged and shown in the error window; the flag stays
                    // false, so no grid refresh follows.
                    Logger.Error("Exception at TaskInsertUpdate:", e);
                    ErrorWindow.ShowErrorWindow(e);
                }

                return noError;
            });

            // After save action finished do something in Dispatcher
            taskInsertUpdate.ContinueWith(x =>
            {
                // No continuation options are passed, so this runs after every outcome of the save
                // task.
                _updateProgress = false;

                // Every exception is caught inside the task, so reading Result here returns the
                // flag instead of rethrowing.
                if (x.Result)
                {
                    // Grid calls must run on the UI thread, so they are queued to the Dispatcher
                    // rather than run on the continuation's thread.
                    this.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        // a finished recurring task needs a full refresh
                        if (task.CanUserRepeat && task.DoneInPercent == 100 && ((ITask)task).RecurringParentId != Guid.Empty)
                        {
                            RefreshTasks();
                        }
                        else
                        {
                            // Otherwise only the grid is rebound, so it shows the changed values
                            // without reloading the list.
                            DataGridTasks.Rebind();
                        }

                        if (CurrentTask != null)
                        {
                            DataGridTasks.ScrollIntoView(CurrentTask);
                        }
                    }));
                }
            });

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave TaskInsertUpdate.");
            }
        }

        /// <summary>
        /// Builds the list for the category filter: task categories, then alarm categories not yet
        /// present, then a "none" entry. IsChecked is then set from the filter's
        /// semicolon-separated names.
        /// </summary>
        private IList<Category> CategoryFilterItemsSource()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry CategoryFilterItemsSource.");
            }

            IList<Category> categories = _persistVarRepository.GetCategories();

            // Contains uses Category equality, so an alarm category equal to an existing one is
            // skipped.
            foreach (var alarmCategory in _persistVarRepository.GetCategories(new Alarm().CategoryPersistVarName))
            {
                if (!categories.Contains(alarmCategory))
                {
                    categories.Add(alarmCategory);
                }
            }

            // Appended after the duplicate check, so it is always the last item, even if a
            // category with the same text exists.
            categories.Add(new Category(Strings.Category_None, false, false)); // add none category

            // set IsChecked for categories from filter
            if (_filter != null && _filter.ShowForSpecifiedCategories != null)
            {
                var checkedCategoryNames = new List<string>();
                // Example: " Work;;home " splits into " Work", "" and "home ", which gives the
                // checked names "work" and "home". Empty parts are dropped.
                var filterCategories = _filter.ShowForSpecifiedCategories.Split(';');
                foreach (var categoryName in filterCategories)
                {
                    if (!String.IsNullOrEmpty(categoryName.Trim()))
                    {
                        checkedCategoryNames.Add(categoryName.Trim().ToLower());
                    }
                }

                foreach (var selectableCategory in categories)
                {
                    // Both sides are lowercased and compared through ToString, so case differences
                    // are ignored. When the filter is null, IsChecked is left unchanged.
                    if (checkedCategoryNames.Contains(selectableCategory.ToString().ToLower()))
                    {
                        selectableCategory.IsChecked = true;
                    }
                    else
                    {
                        selectableCategory.IsChecked = false;
                    }
                }
            }

            return categories;
        }

        /// <summary>
        /// Returns false only when the user cancels the save prompt, which keeps the selection on
        /// this task. Untouched new tasks are dropped silently and clean tasks pass. Dirty tasks
        /// prompt Yes to save, No to discard or Cancel to stay.
        /// </summary>
        private bool CheckWriteTask(IAbstractTask task)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry CheckWriteTask. Parameter: task {0}", task);
            }

            // A new task with no edits was never stored, so removing it from the list is enough.
            if (task.IsNew && !task.IsDirty)
            {
                // delete task, which is new and not dirty 
                _currentTasks.Remove(task);

                return true;
            }

            if (!task.IsDirty) return true;

            var msgResult = MessageBox.Show(
                string.Format(Strings.MsgBox_AskSave, task.Subject),
                Strings.ApplicationTitle,
                MessageBoxButton.YesNoCancel,
                MessageBoxImage.Question);

            switch (msgResult)
            {
                case MessageBoxResult.Yes:
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Save task before selection change. Insert or update dirty task.");
                    }
                    // The save runs asynchronously, so true is returned before it finishes;
                    // failures are reported by TaskInsertUpdate's own handlers.
                    TaskInsertUpdate(task);
                    break;
                case MessageBoxResult.Cancel:
                    return false;
                case MessageBoxResult.No:
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("No save task before selection change. Refresh dirty task.");
                    }
                    // A new task has no stored copy to reload, so discarding removes it. An
                    // existing task is reloaded so the edits are overwritten.
                    if (task.IsNew)
                    {
                        // delete new and dirty object
                        _currentTasks.Remove(task);
                    }
                    else
                    {
                        RefreshTask(task);
                    }
                    break;
            }

            return true;
        }

        /// <summary>
        /// Waits up to 4000 ms for _thread to finish and continues even if the wait times out.
        /// Then, on the UI thread, it clears UnRead and records the read state in the repository.
        /// </summary>
        private void MarkTaskAsRead(object currentTask)
        {
            _thread.Join(4000);

            // Update UI in Dispatcher
            Dispatcher.Invoke(new Action(() =>
            {
                // The argument must be an ITask, otherwise the cast throws.
                ITask task = (ITask) currentTask;
                task.UnRead = false;
                _taskRepository.SetAsRead(task.Id);
            }));
        }

        private void SetTaskAsReadUnread(ITask task)
        {
            // The flag flips locally first; a new, unsaved task gets no repository write.
            task.UnRead = !task.UnRead;
            if (task.IsNew) return;

            if (task.UnRead)
            {
                _taskRepository.SetAsUnRead(task.Id);
                // Adding it to _lastUnReadTasks keeps NotifyAboutNewTasks from announcing a task
                // the user marked unread. The call is skipped while that list is null.
                _lastUnReadTasks?.Add(task);
            }
            else
            {
                _taskRepository.SetAsRead(task.Id);
            }
        }

        /// <summary>
        /// A minimized window is restored, a hidden or collapsed window is shown, and otherwise
        /// BringIntoView is requested.
        /// </summary>
        private void RestoreApplication()
        {
            if (WindowState == WindowState.Minimized)
            {
                WindowState = WindowState.Normal;
            }
            else if (Visibility == Visibility.Hidden || Visibility == Visibility.Collapsed)
            {
                Show();
            }
            else
            {
                BringIntoView();
            }
        }

        /// <summary>
        /// Selects the task with the given id from _currentTasks and falls back to the first task
        /// when none matches. It does nothing when the list is null.
        /// </summary>
        private void SelectLastSelectedTask(Guid id)
        {
            if (_currentTasks == null) return;

            if (id == Guid.Empty)
            {
                SelectFirstTask();
            }

            var task = _currentTasks.Where(p => p.Id == id).FirstOrDefault();
            if (task != null)
            {
                CurrentTask = task;
                return;
            }

            SelectFirstTask();
        }

        /// <summary>
        /// Queries both repositories with the same _remindFilter and returns tasks and alarms
        /// together as a plain list.
        /// </summary>
        private IList<IAbstractTask> TasksToRemind()
        {
            IList<ITask> tasks = _taskRepository.GetTasks(_remindFilter);
            IList<IAlarm> alarms = _alarmRepository.GetAlarms(_remindFilter);
            var ocTasks = new ObservableCollection<IAbstractTask>(tasks);
            var ocAlarms = new ObservableCollection<IAbstractTask>(alarms);
            // Concat keeps the order, so every task comes before every alarm.
            IList<IAbstractTask> tasksToRemind = new ObservableCollection<IAbstractTask>(ocTasks.Concat(ocAlarms));

            return tasksToRemind?.ToList();
        }

        /// <summary>
        /// Wires the embedded reminder control. Both handlers share customFilter, which holds the
        /// current user and is changed on each selection.
        /// </summary>
        private void InitializeRemindControl()
        {
            var customFilter = new Filter { ShowForResponsibleUser = _userRepository.GetCurrentUser() };

            RemindControl.SelectedTaskChanged += (sender, e) =>
            {
                // Elapsed minutes since the reminder's end date, truncated, plus one. Example: an
                // EndDate 90.5 minutes ago gives (int)90.5 + 1 = 91. Value throws if EndDate is
                // null.
                int reminderCheckPeriod = (int)(DateTime.Now - RemindControl.CurrentTask.EndDate).Value.TotalMinutes + 1;
                
                customFilter.ReminderCheckPeriod = reminderCheckPeriod;
                customFilter.ShowRemindTasksOnly = true;
                ShowTask(RemindControl.CurrentTask, customFilter);
                // The control is hidden once a task has been picked from it.
                RemindControl.Visibility = Visibility.Hidden;
            };

            RemindControl.TaskUpdated += (sender, e) =>
            {
                // After an edit in the control, the main list reloads that task by id with the
                // same filter.
                RefreshTask(RemindControl.CurrentTask.Id, customFilter);
            };
        }

        /// <summary>
        /// Always feeds the reminders to the embedded control. The separate window gets them and is
        /// shown only if it is already loaded.
        /// </summary>
        private void ShowRemindControl(IList<IAbstractTask> tasksToRemind)
        {
            RemindControl.Initialize(tasksToRemind, _taskRepository, _alarmRepository, _recordLinkService);


            if (_remindWindow == null || !_remindWindow.IsLoaded) return;

            _remindWindow.Initialize(tasksToRemind, _taskRepository, _alarmRepository, _recordLinkService);
            _remindWindow.Show();
        }

        /// <summary>
        /// Creates the window on first use or after it has been closed, when IsLoaded is false. It
        /// hooks the same handlers as the embedded control and applies the saved geometry, then
        /// fills the window and brings it to the front.
        /// </summary>
        private void ShowRemindWindow(IList<IAbstractTask> tasksToRemind)
        {
            if (_remindWindow == null || !_remindWindow.IsLoaded)
            {
                _remindWindow = new RemindWindow();
                var customFilter = new Filter { ShowForResponsibleUser = _userRepository.GetCurrentUser() };

                _remindWindow.SelectedTaskChanged += (sender, e) =>
                {
                    // Same elapsed-minutes calculation as in InitializeRemindControl; the main
                    // window is shown before the task is selected.
                    int reminderCheckPeriod = (int)(DateTime.Now - _remindWindow.CurrentTask.EndDate).Value.TotalMinutes + 1;

                    customFilter.ReminderCheckPeriod = reminderCheckPeriod;
                    customFilter.ShowRemindTasksOnly = true;
                    Show();
                    ShowTask(_remindWindow.CurrentTask, customFilter);
                };

                _remindWindow.TaskUpdated += (sender, e) =>
                {
                    RefreshTask(_remindWindow.CurrentTask.Id, customFilter);
                };

                // Held in a Window variable because GeometryFromString takes its argument by ref.
                Window geometryWindow = _remindWindow;
                WindowGeometry.GeometryFromString(Settings.Default.RemindWindowGeometry, ref geometryWindow);
            }

            _remindWindow.Initialize(tasksToRemind, _taskRepository, _alarmRepository, _recordLinkService);
            _remindWindow.Show();
            if (_remindWindow.WindowState == WindowState.Minimized) { _remindWindow.WindowState = WindowState.Normal; }
            _remindWindow.Activate();
            // Setting Topmost to true and then false brings the window above others without
            // leaving it pinned there.
            _remindWindow.Topmost = true;
            _remindWindow.Topmost = false;
            _remindWindow.Focus();
        }

        /// <summary>
        /// Counts unread tasks whose responsible user is the current user and which were not in the
        /// previous unread list, then shows one tray balloon for them. The current unread list then
        /// becomes the comparison list for the next call.
        /// </summary>
        private void NotifyAboutNewTasks()
        {
            try
            {
                string notifyText = string.Empty;
                var newTasks = 0;

                // The as-cast keeps only Task instances, so alarms are never counted.
                var unReadTasks = _currentTasks
                    .Select(abstractTask => abstractTask as Task)
                    .Where(task => task != null && task.UnRead)
                    .Cast<IAbstractTask>()
                    .ToList();

                foreach (ITask task in (IEnumerable<IAbstractTask>)unReadTasks)
                {
                    // A task counts as new when no entry with its id is in _lastUnReadTasks.
                    if (task.Responsible.Equals(_userRepository.GetCurrentUser()) &&
                        _lastUnReadTasks.Where(p => p.Id == task.Id).FirstOrDefault() == null)
                    {
                        newTasks++;
                        // Overwritten on each match, so the balloon text describes the last
                        // matching task while the title carries the count.
                        notifyText = string.Format("{0}{1}{2}: {3}{4}{5}: {6}",
                            task.Subject, Environment.NewLine, Strings.Label_End, task.EndDate.Value.Date,
                            Environment.NewLine, Strings.Label_Responsible, task.ResponsibleMemberName);
                    }
                }

                // Replaced even when nothing was announced, so a task is announced at most once
                // while it stays unread.
                _lastUnReadTasks = unReadTasks;

                if (newTasks > 0)
                {
                    string notifyTitle;

                    if (newTasks == 1)
                    {
                        // Example: 3 new tasks give "3" followed by the plural text.
                        notifyTitle = newTasks + Strings.TipText_newTask;
                    }
                    else
                    {
                        notifyTitle = newTasks + Strings.TipText_newTasks;
                    }

                    var balloon = new NotifyBalloon();
                    balloon.BalloonTitle = notifyTitle;
                    balloon.BalloonText = notifyText;

                    // Slides in and closes after 4000 ms.
                    _notifyIcon.ShowCustomBalloon(
                        balloon,
                        PopupAnimation.Slide, 4000);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Does nothing for null or for the task that is already current. If the list holds an
        /// entry with the same id, that entry is selected. Otherwise the task is reloaded with the
        /// filter, appended, and selected.
        /// </summary>
        private void ShowTask(IAbstractTask task, Filter filter)
        {
            try
            {
                if (task == null)
                {
                    return;
                }

                if (CurrentTask != null && CurrentTask.Id == task.Id)
                {
                    return;
                }

                // if task allready exists, no refresh take place
                IAbstractTask taskAtList = _currentTasks.Where(p => p.Id == task.Id).FirstOrDefault();
                if (taskAtList != null)
                {
                    CurrentTask = taskAtList;
                }
                else
                {
                    // The object returned by Refresh, not the argument, is the one added and
                    // selected.
                    taskAtList = task.Refresh(_alarmRepository, _taskRepository, filter);
                    _currentTasks.Add(taskAtList);
                    CurrentTask = taskAtList;
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Joins the alarm repository's creation errors into one numbered text and shows it in the
        /// error window when there are any. It then clears the collection.
        /// </summary>
        private void ShowRepositoryCreationExceptions()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry");
            }

            int i = 0;
            string informationText = Environment.NewLine;

            foreach (Exception ex in _alarmRepository.RepositoryCreationExceptions)
            {
                i++;
                // The exact type check means subclasses get the plain format. Example entry: "1.
                // Table name: T, property value: V" followed by the message on its own line.
                if (ex.GetType() == typeof(AlarmDefinitionCreationException))
                {
                    informationText = string.Format("{0}{1}. Table name: {2}, property value: {3}{4}{5}{6}",
                        informationText, i, ((AlarmDefinitionCreationException)ex).TableName, ((AlarmDefinitionCreationException)ex).PropertyValue,
                        Environment.NewLine, ex.Message, Environment.NewLine);
                }
                else
                {
                    informationText = string.Format("{0}{1}. {2}{3}", informationText, i, ex.Message, Environment.NewLine);
                }
            }

            if (i > 0)
            {
                // The numbered text is carried as the message of the inner exception.
                ErrorWindow.ShowErrorWindow(new Exception(Strings.ExceptionsWhileLoadingAlarmRepo, new Exception(informationText)));
            }

            // Cleared even when empty, so the same errors are not shown twice.
            _alarmRepository.ClearRepositoryCreationExceptions();

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave");
            }
        }

        /// <summary>
        /// task ckeck period in minutes
        /// </summary>
        private int GetReminderCheckPeriod()
        {
            // A stored value must be a boxed int or the cast throws; when no value is set, the
            // default is 2 minutes.
            object value = _userPropertyRepository.GetPrivateUserProperty(ReminderCheckPeriodPropertyName);

            if (value != null)
            {
                return (int)value;
            }

            return 2;
        }

        private void SetShowHideTaskDetailsBtnImage()
        {
            // A height above zero means the pane is open, so the button offers to hide it, and
            // vice versa.
            if (gridRowTaskDetailsHeight.Height.Value > 0)
            {
                imgShowHideDetailsBtn.Source = new BitmapImage(new Uri("Resources\\MoveDown.png", UriKind.Relative));
                btnShowHideDetails.ToolTip = Strings.ToolTip_HideTaskDetails;
            }
            else
            {
                imgShowHideDetailsBtn.Source = new BitmapImage(new Uri("Resources\\MoveUp.png", UriKind.Relative));
                btnShowHideDetails.ToolTip = Strings.ToolTip_ShowTaskDetails;
            }

            if (CurrentTask != null)
            {
                DataGridTasks.ScrollIntoView(CurrentTask);
            }
        }

        /// <summary>
        /// Builds an OR filter that keeps rows whose Subject contains the search value, or rows
        /// that are new, so new tasks stay visible whatever text is typed. Only the Subject
        /// descriptor is kept in a field.
        /// </summary>
        private void CreateDataGridTasksFilterDescriptors()
        {
            _compositeDescriptor = new CompositeFilterDescriptor();
            _compositeDescriptor.LogicalOperator = FilterCompositionLogicalOperator.Or;

            _descriptorSubject = new FilterDescriptor();
            _descriptorSubject.Member = "Subject";
            _descriptorSubject.Operator = FilterOperator.Contains;
            _descriptorSubject.Value = string.Empty;

            var descriptor = new FilterDescriptor();
            descriptor.Member = "IsNew";
            descriptor.Operator = FilterOperator.IsEqualTo;
            descriptor.Value = true;
            _compositeDescriptor.FilterDescriptors.Add(_descriptorSubject);
            _compositeDescriptor.FilterDescriptors.Add(descriptor);
        }

        /// <summary>
        /// When an alarm is current and compact details are on, an open pane shrinks to 32 pixels
        /// and the details grid is hidden. Otherwise an open pane below 100 grows to 200 in the
        /// Normal profile; in the Compact profile it takes the combined height of the detail and
        /// task rows.
        /// </summary>
        private void ChangeAlarmDetailsCompactView()
        {
            if (!HasCurrentTask) return;

            if (CurrentTask.TaskType == nameof(Alarm) && CompactAlarmDetails)
            {
                if (gridRowTaskDetailsHeight.Height.Value > 0)
                {
                    gridRowTaskDetailsHeight.Height = new GridLength(32);
                }
            }
            else
            {
                if (gridRowTaskDetailsHeight.Height.Value > 0)
                {
                    if (gridRowTaskDetailsHeight.Height.Value < 100 && _currentProfile == ProfileEnum.Normal)
                    {
                        gridRowTaskDetailsHeight.Height = new GridLength(200);
                        DataGridTasks.ScrollIntoView(CurrentTask);
                    }
                }

                if (gridRowTaskDetailsHeight.Height.Value > 0 && _currentProfile == ProfileEnum.Compact)
                {
                    // Example: actual heights of 150 and 300 give a 450 pixel detail row.
                    gridRowTaskDetailsHeight.Height = new GridLength(gridRowTaskDetailsHeight.ActualHeight + gridRowTasks.ActualHeight);
                    DataGridTasks.ScrollIntoView(CurrentTask);
                }
            }

            GridTaskDetails.Visibility = CurrentTask.TaskType == nameof(Alarm) && CompactAlarmDetails ? Visibility.Collapsed : Visibility.Visible;
            btnAlarmDetails.Visibility = CurrentTask.TaskType == nameof(Alarm) ? Visibility.Visible : Visibility.Collapsed;
            // The splitter is shown or hidden together with the details grid.
            gridSplitter.Visibility = GridTaskDetails.Visibility;
        }
        #endregion

        #region Setting
        /// <summary>
        /// Writes the current profile's layout to Settings.Default and saves it. Nothing is written
        /// until a profile has been loaded.
        /// </summary>
        private void SaveProfile()
        {
            if (!_profileLoaded) return;
            
            // The selected task is remembered only while the filter shows the current user's
            // tasks.
            if (CurrentTask != null && _filter.ShowForResponsibleUser.Equals(_userRepository.GetCurrentUser()))
            {
                Settings.Default.SelectedTask = CurrentTask.Id;
            }

            switch (_currentProfile)
            {
                case ProfileEnum.Normal:

                    Settings.Default.TaskDetailsHeight = gridRowTaskDetailsHeight.Height;
                    Settings.Default.NormalWindowGeometry = WindowGeometry.GeometryToString(this);
                    Settings.Default.RibbonQuickAccessToolBar = XamlWriter.Save(GetQuickAccessToolbarButtons());
                    Settings.Default.RibbonIsMinimized = Ribbon.IsMinimized;
                    Settings.Default.ShowRibbonQuickAccessToolBarOnTop = Ribbon.ShowQuickAccessToolBarOnTop;

                    // The grid layout is persisted only in the Normal profile.
                    _dataGridTasksSettings.SaveToStorage();

                    break;
                case ProfileEnum.Compact:
                    Settings.Default.CompactWindowGeometry = WindowGeometry.GeometryToString(this);
                    Settings.Default.RibbonQuickAccessToolBarCompactView = XamlWriter.Save(GetQuickAccessToolbarButtons());
                    Settings.Default.RibbonIsMinimizedCompactView = Ribbon.IsMinimized;
                    Settings.Default.ShowRibbonQuickAccessToolBarOnTopCompactView = Ribbon.ShowQuickAccessToolBarOnTop;

                    break;
                default:
                    break;
            }
            
            Settings.Default.DefaultSettings = false; // defaultsettings now used, so settings are no more default
            Settings.Default.Save();
        }

        /// <summary>
        /// Last Task settings saved in private user property on server
        /// </summary>
        private void SaveSettingsInPrivateUserProperty()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry");
            }

            try
            {
                // Stays null when the stored grid element produces an empty stream.
                string dataGridSettings = null;

                // Get User setting
                ObjectStorage storeage = PersistenceManager.GetStorage();
                PersistenceManager manager = new PersistenceManager();

                // Saves the stored state of the element keyed gvDataGridTasks into a stream, which
                // is then read as text.
                using (Stream stream = manager.Save(storeage.GetElement("gvDataGridTasks")))
                {
                    if (stream.Length > 0)
                    {
                        dataGridSettings = new StreamReader(stream).ReadToEnd();
                    }
                }

                // Store datagrid settings in user private property
                UserSettings userSettings = new UserSettings(dataGridSettings);
                // Stored under OSTM_Settings, the same name used in the log messages.
                _userPropertyRepository.SetPrivateUserProperty("OSTM_Settings", userSettings.SerializeToString());

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Saved in private user property OSTM_Settings");
                }
            }
            catch (Exception e)
            {
                // Failures are logged with only the inner exception and are not rethrown, so the
                // caller carries on.
                if (Logger.IsErrorEnabled)
                {
                    Logger.Error($"Error by saving in private user property OSTM_Settings: {e.InnerException}");
                }
            }

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave");
            }
        }
        #endregion
    }
}
