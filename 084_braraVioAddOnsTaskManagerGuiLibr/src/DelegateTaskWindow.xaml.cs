/*
 * Shows a dialog that reassigns a task to another responsible user and, when the task is the
 * concrete Task type, to a responsible group. Initialize must run after construction: it stores
 * the task and repositories, loads the choice lists and then binds the window to itself. The
 * ResponsibleUser and ResponsibleGroup setters clear each other whenever a named value is picked,
 * so that only one holds a name. On Delegate the task is changed in place and saved through
 * TaskInsertUpdate, which sets Delegated on success. When the save is refused, the old values are
 * written back.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Model.Exceptions;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Window for task delegation.
    /// </summary>
    public partial class DelegateTaskWindow : Window
    {
        private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(TaskDetails));

        /// <summary>
        /// These are null until Initialize runs, and every handler below reads them without
        /// checking.
        /// </summary>
        private IAbstractTask _task;
        private IUserRepository _userRepository;
        private ITaskRepository _taskRepository;
        private IAlarmRepository _alarmRepository;

        /// <summary>
        /// Backing fields for the two selections. Each setter may overwrite the other field with an
        /// empty user or group.
        /// </summary>
        private User _responsibleUser;
        private Group _responsibleGroup;

        /// <summary>
        /// Constructor.
        /// </summary>
        public DelegateTaskWindow()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Create DelegateTaskWindow instance");
            }

            InitializeComponent();
        }

        /// <summary>
        /// Set user repository, task repository, alarm repository and the task to delegate.
        /// </summary>
        /// <param name="task">task to delegate</param>
        /// <param name="userRepository">user repository</param>
        /// <param name="taskRepository">task repository</param>
        /// <param name="alarmRepository">alarm repository</param>
        public void Initialize(IAbstractTask task, IUserRepository userRepository, ITaskRepository taskRepository, IAlarmRepository alarmRepository)
        {
            _task = task;
            _userRepository = userRepository;
            _taskRepository = taskRepository;
            _alarmRepository = alarmRepository;

            // The setter throws ArgumentNullException on null, so the task passed in must already
            // have a responsible user.
            ResponsibleUser = task.Responsible;
            UserList = userRepository.GetActiveUsers();
            // Only a concrete Task carries a responsible group and completion notification. For
            // other task types, ResponsibleGroup and GroupList stay null.
            Task defaultTask = task as Task;
            if (defaultTask != null)
            {
                ResponsibleGroup = defaultTask.ResponsibleGroup;
                GroupList = userRepository.GetGroups();
                chkNotifyTaskCompletion.IsEnabled = true;
                // The checkbox is bound to the task object itself, not to this window, so its
                // value goes straight to the task.
                chkNotifyTaskCompletion.DataContext = _task as Task;
            }

            // The window does not raise property-change notifications. Setting the DataContext
            // after the lists are filled lets the bindings read the final values.
            DataContext = this;
        }

        public User ResponsibleUser
        {
            get { return _responsibleUser; }
            set
            {
                if (value == null) { throw new ArgumentNullException("value"); }

                // Setting the same user again changes nothing and leaves the group untouched.
                if (_responsibleUser != value)
                {
                    // Picking a user with a non-empty name while a group is set replaces the group
                    // with Group.EmptyGroup(). For example, choosing a named user after a group
                    // clears the group choice.
                    if (ResponsibleGroup != null &&
                        !String.IsNullOrEmpty(value.Name))
                    {
                        ResponsibleGroup = Group.EmptyGroup();
                    }

                    _responsibleUser = value;
                }
            }
        }

        public Group ResponsibleGroup
        {
            get { return _responsibleGroup; }
            set
            {
                if (value == null) { throw new ArgumentNullException("value"); }

                if (_responsibleGroup != value)
                {
                    // This mirrors the user setter: a named group replaces the user with
                    // User.EmptyUser(). That goes through the ResponsibleUser setter, which only
                    // touches the group again if the empty user's Name is non-empty.
                    if (ResponsibleUser != null &&
                        !String.IsNullOrEmpty(value.Name))
                    {
                        ResponsibleUser = braraVio.AddOns.TaskManager.Model.User.EmptyUser();
                    }

                    _responsibleGroup = value;
                }
            }
        }

        public IList<User> UserList { get; set; }

        public IList<Group> GroupList { get; set; }

        /// <summary>
        /// This becomes true only after a successful save and stays true, so the caller can tell
        /// whether the task was changed.
        /// </summary>
        public bool Delegated { get; private set; }

        # region Control events

        private void btnDelegate_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry btnDelegate_Click.");
            }

            try
            {
                // The previous responsible user is kept so it can be restored if the save is
                // refused.
                var oldResponsible = _task.Responsible;
                _task.Responsible = ResponsibleUser;
                Task defaultTask = _task as Task;
                if (defaultTask != null)
                {
                    var oldGroup = defaultTask.ResponsibleGroup;
                    var oldStatus = defaultTask.Status;
                    var oldDoneInPercent = defaultTask.DoneInPercent;
                    var oldUnRead = defaultTask.UnRead;
                    defaultTask.ResponsibleGroup = ResponsibleGroup;
                    // A delegated Task restarts as NeedsAction with 0 percent done, whatever its
                    // progress was before.
                    defaultTask.Status = Status.NeedsAction.ToString();
                    defaultTask.DoneInPercent = 0;
                    // The task is marked unread only when the creator and the new responsible user
                    // differ. A task delegated back to its creator keeps its old unread flag.
                    if (!defaultTask.CreatedBy.Equals(defaultTask.Responsible))
                    {
                        defaultTask.UnRead = true;
                    }
                    TaskInsertUpdate(defaultTask);
                    // TaskInsertUpdate handles the two concurrency exceptions itself and leaves
                    // Delegated false. The Task-only fields are then reset to their saved values
                    // so the object in memory matches what is stored.
                    if (!Delegated)
                    {
                        defaultTask.ResponsibleGroup = oldGroup;
                        defaultTask.Status = oldStatus;
                        defaultTask.DoneInPercent = oldDoneInPercent;
                        defaultTask.UnRead = oldUnRead;
                    }
                }
                else
                {
                    TaskInsertUpdate(_task);
                }
                // Restores the responsible user for both task kinds when the save was refused.
                if (!Delegated)
                {
                    _task.Responsible = oldResponsible;
                }

                // The window closes after a refused save too, once the message box has been
                // dismissed. Only other exceptions reach the catch below, which keeps the window
                // open.
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("btnDelegate_Click: Exception by delegating task {0}", _task), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry btnCancel_Click.");
            }

            try
            {
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("btnCancel_Click: Exception at cloasing Delegation window", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion

        /// <summary>
        /// Saves the task through its own Update method with the alarm and task repositories. It
        /// catches only the two conflict exceptions, so any other exception from Update goes to the
        /// caller.
        /// </summary>
        private void TaskInsertUpdate(IAbstractTask task)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry TaskInsertUpdate. Parameter: task {0}", task);
            }

            try
            {
                task.Update(_alarmRepository, _taskRepository);

                // This is reached only if Update did not throw.
                Delegated = true;
            }
            catch (TaskChangedByAnotherUserException ex)
            {
                // The task was changed elsewhere. The exception text is shown, and Delegated stays
                // false, so the caller restores the old values.
                Logger.WarnFormat("Task {0} changed by another user", task);
                MessageBox.Show(ex.Message, Strings.ApplicationTitle, MessageBoxButton.OK);
            }
            catch (TaskNotFoundException)
            {
                // The stored task no longer exists. The user is told that the changes were
                // discarded.
                Logger.WarnFormat("Task {0} not found", task);
                MessageBox.Show(Strings.MsgBox_ChangesDiscarded, Strings.ApplicationTitle, MessageBoxButton.OK);
            }

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave TaskInsertUpdate.");
            }
        }
    }
}
