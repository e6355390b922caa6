/*
 * Hosts a task editor that a caller prepares through Initialize. Initialize stores the
 * repositories, binds the task as DataContext, fills the priority and category lists and wires the
 * embedded RepeatUserControl. The control starts hidden and hides itself again when OK, Cancel or
 * the repeat pane finishes, and both OK and a confirmed repeat raise UpdateRecurringTask with the
 * task as sender. Routed command handlers link or unlink a record and open a delegation dialog,
 * each reading the task through CurrentTask, so Initialize must run before these commands can act.
 * Failures in those commands are logged and shown in an error window rather than rethrown.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.AddOns.TaskManager.Model;
using System.Text.RegularExpressions;
using log4net;
using braraVio.AddOns.TaskManager.Repository;
using Telerik.Windows.Controls;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for RepeatTaskEditUserControl.xaml
    /// </summary>
    public partial class RepeatTaskEditUserControl : UserControl
    {
        #region Private constants
        private static readonly ILog Logger = LogManager.GetLogger(typeof(RepeatTaskEditUserControl));
        #endregion

        #region Private Members
        RepeatUserControl _repeatControl;

        /// <summary>
        /// Used only by the link-record command and may be null, in which case
        /// LinkTaskToRecord_CanExecute keeps that command disabled.
        /// </summary>
        IRecordLinkService _recordLinkService;
        /// <summary>
        /// These three are stored only to hand on to DelegateTaskWindow, and Initialize checks
        /// userRepository for null but not the task or alarm repositories.
        /// </summary>
        IUserRepository _userRepository;
        ITaskRepository _taskRepository;
        IAlarmRepository _alarmRepository;
        #endregion

        #region Properties


        /// <summary>
        /// Raised with the current task as sender, not this control, whenever the user confirms
        /// either here or in the repeat pane, so handlers should cast sender to ITask.
        /// </summary>
        public event EventHandler UpdateRecurringTask;

        /// <summary>
        /// Gets the current task.
        /// </summary>
        /// <value>The current task.</value>
        private ITask CurrentTask
        {
            get
            {
                // Returns null when no task is bound and throws when DataContext holds anything
                // other than an ITask, so a caller that has tested HasCurrentTask can still get an
                // exception on a wrong type.
                if (DataContext == null) return null;

                ITask task = DataContext as ITask;
                if (task == null)
                {
                    // Should not happen
                    throw new ApplicationException(String.Format("Datacontext of RepeatTaskEditUserControl is of invalid type {0}.", DataContext.GetType()));
                }
                return task;
            }
        }

        /// <summary>
        /// Gets if current task has valid task.
        /// </summary>
        /// <value>The has current task.</value>
        private bool HasCurrentTask
        {
            get { return DataContext != null; }
        }

        /// <summary>
        /// Gets if current task has linked with record or not.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has current task with linked record; otherwise, <c>false</c>.
        /// </value>
        private bool HasCurrentTaskWithLinkedRecord
        {
            // Reads IsEmpty on LinkedRecord directly, so an unlinked task must carry an empty link
            // object rather than null, as DeleteLinkToRecord_Executed does.
            get { return HasCurrentTask && !(CurrentTask.LinkedRecord.IsEmpty); }
        }
        #endregion

        #region Constructors


        /// <summary>
        /// Initializes a new instance of the <see cref="RepeatTaskEditUserControl"/> class.
        /// </summary>
        public RepeatTaskEditUserControl()
        {
            InitializeComponent();
            // Set default task to empty data context
            DataContext = null;
            // Hidden keeps the control's layout space reserved, unlike Collapsed, and the editor
            // stays invisible until a caller changes Visibility.
            this.Visibility = Visibility.Hidden;

        }
        #endregion

        #region Public functions
        /// <summary>
        /// Must be called before the editor is shown, and may be called again for another task,
        /// which replaces the stored repositories and rebinds everything.
        /// </summary>
        public void Initialize(ITask task, IUserRepository userRepository, IRecordLinkService recordLinkService, IPersistVarRepository persistVarRepository, ITaskRepository taskRepository, IAlarmRepository alarmRepository)
        {
            if (task == null)
            {
                throw new ArgumentNullException("task", "task is null");
            }

            if (userRepository == null)
            {
                throw new ArgumentNullException("userRepository", "userRepository is null.");
            }
            _recordLinkService = recordLinkService;
            _userRepository = userRepository;
            _taskRepository = taskRepository;
            _alarmRepository = alarmRepository;
            DataContext = null; // Force revalidation of used bindings
            DataContext = task;
            // The choice lists come from the task itself, and persistVarRepository is not stored,
            // being used only for these two calls.
            cmbPriority.ItemsSource = task.GetPriorityList(persistVarRepository);
            cmbCategories.ItemsSource = task.GetCategoryList(persistVarRepository);
            InitializeRepeatUserControl();
        }
        #endregion

        private void InitializeRepeatUserControl()
        {
            // Each call removes the two handlers before adding them, so repeated Initialize calls
            // raise UpdateRecurringTask only once per confirmation.
            _repeatControl = null;
            _repeatControl = this.RepeatControl;
            // Shows the pane's separators and its two switch buttons, which move the user between
            // the task fields and the repeat settings.
            _repeatControl.TabSeparatorLeft.Visibility = Visibility.Visible;
            _repeatControl.TabSeparatorRight.Visibility = Visibility.Visible;
            _repeatControl.RepeatSettingsButton.Visibility = Visibility.Visible;
            _repeatControl.TaskSettingsButton.Visibility = Visibility.Visible;
            // The pane's Initialize may create a default weekly RepeatPeriod on the task, so this
            // runs before any of the pane's confirm or cancel handlers can fire.
            _repeatControl.Initialize(CurrentTask);
            _repeatControl.CreateRecurringTask -= new EventHandler(RepeatControl_CreateRecurringTask);
            _repeatControl.CloseRequest -= new EventHandler(_repeatControl_CloseRequest);
            _repeatControl.CreateRecurringTask += new EventHandler(RepeatControl_CreateRecurringTask);
            _repeatControl.CloseRequest += new EventHandler(_repeatControl_CloseRequest);
        }

        #region Events

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled) Logger.DebugFormat("Called OK_Click()");
            // Hiding comes after raising the event, so a handler that throws leaves the editor
            // visible.
            if (UpdateRecurringTask != null) UpdateRecurringTask(CurrentTask, EventArgs.Empty);
            Visibility = Visibility.Hidden;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled) Logger.DebugFormat("Called CancelButton_Click()");
            // Only hides, and raises no event, so the owner is not told about a cancel.
            Visibility = Visibility.Hidden;
        }

        private void txtDuration_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex("^[\\d]{0,}$");
            // The candidate text is the box's current Value with the typed characters appended at
            // the end, whatever the caret position, and a null Value contributes nothing. For
            // example, a Value of 12 with input 5 checks 125 and is allowed, while input a checks
            // 12a and is blocked.
            string newText = (sender as RadMaskedTextBox).Value?.ToString() + e.Text;
            e.Handled = !regex.IsMatch(newText);
        }

        private void RepeatSettingsButton_Click(object sender, RoutedEventArgs e)
        {
            // Shows the repeat pane over the task fields, and the pane hides itself again through
            // its own buttons.
            _repeatControl.Visibility = Visibility.Visible;
        }

        private void _repeatControl_CloseRequest(object sender, EventArgs e)
        {
            // A cancel in the repeat pane therefore hides this editor too, and the null event args
            // are never read by CancelButton_Click.
            CancelButton_Click(sender, null);
        }

        private void RepeatControl_CreateRecurringTask(object sender, EventArgs e)
        {
            if (Logger.IsDebugEnabled) Logger.DebugFormat("RepeatControl_CreateRecurringTask()");
            // Same outcome as OK_Click, so confirming the recurrence in the pane commits the whole
            // edit.
            if (UpdateRecurringTask != null) UpdateRecurringTask(CurrentTask, EventArgs.Empty);
            Visibility = Visibility.Hidden;
        }
        #endregion

        #region Link to record
        private void LinkTaskToRecord_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Also requires the link service, because LinkTaskToRecord_Executed calls it without a
            // null check.
            e.CanExecute = HasCurrentTask && _recordLinkService != null;
        }

        private void LinkTaskToRecord_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called LinkTaskToRecord_Executed but has no current task");
                }
                return;
            }
            try
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.InfoFormat("LinkTaskToRecord_Executed: current task {0}", CurrentTask);
                }
                // Replaces any existing link with the record the service creates, and if Create
                // throws the assignment is skipped, so the previous link stays in place.
                CurrentTask.LinkedRecord = _recordLinkService.Create();
                if (Logger.IsDebugEnabled)
                {
                    Logger.DebugFormat("Linked Record {0} to task {1}", CurrentTask.LinkedRecord, CurrentTask);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("LinkTaskToRecord_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void DeleteLinkToRecord_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = HasCurrentTaskWithLinkedRecord;
        }

        private void DeleteLinkToRecord_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Tests the same condition as DeleteLinkToRecord_CanExecute and only logs when it
            // fails.
            if (!HasCurrentTaskWithLinkedRecord)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called DeleteLinkToRecord_Executed but has no current task " +
                      "or task has no valid RecordLink.");
                }
                return;
            }
            try
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.InfoFormat("DeleteLinkToRecord_Executed: current task {0}", CurrentTask);
                }
                // Unlinking assigns RecordLink.EmptyRecordLink instead of null, which keeps
                // HasCurrentTaskWithLinkedRecord from dereferencing null.
                CurrentTask.LinkedRecord = RecordLink.EmptyRecordLink;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("DeleteLinkToRecord_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion
        /// <summary>
        /// Enables the delegate task command if the current task may be delegated by the user.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Input.CanExecuteRoutedEventArgs"/> instance containing the event data.</param>
        private void DelegateTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Only the task's own CanUserDelegate flag decides, and no repository is consulted.
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserDelegate;
        }
        /// <summary>
        /// Handles the Executed event of the DelegateTask control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Input.ExecutedRoutedEventArgs"/> instance containing the event data.</param>
        private void DelegateTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.InfoFormat("DelegateTask_Executed: current task {0}", CurrentTask);
                }
                // GetWindow returns null when this control is not hosted in a WPF Window, and then
                // the dialog is centred on screen instead of being owned.
                Window activeWindow = Window.GetWindow(this);
                DelegateTaskWindow delegateTaskWindow = new DelegateTaskWindow();
                if (activeWindow != null)
                {
                    delegateTaskWindow.Owner = activeWindow;
                }
                else
                {
                    // In Outlook the window cannot be dynamically set as owner
                    delegateTaskWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                }
                delegateTaskWindow.Initialize(CurrentTask, _userRepository, _taskRepository, _alarmRepository);
                // ShowDialog blocks until the dialog closes, and its result is not checked here.
                delegateTaskWindow.ShowDialog();

            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("DelegateTask_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }


    }
}
