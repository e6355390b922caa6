/*
 * Shows tasks that are due for a reminder and lets the user snooze the selected ones, either by a
 * number of minutes or to a chosen date and time. Initialize must run first. It copies the tasks
 * into an observable list that becomes the DataContext, stores the repositories and link service,
 * and selects a task. Snoozing writes the new remind time to each selected task, saves it through
 * UpdateTask and removes it from the list. When the list is empty, the control collapses and
 * raises CloseRequested. Double-clicks on a row cell and successful saves are passed on through
 * SelectedTaskChanged and TaskUpdated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Model.Exceptions;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Gui.Library.Properties;
using log4net;
using System.Windows.Controls.Primitives;
using Telerik.Windows.Controls;
using Telerik.Windows.Data;
using System.Collections;

using Telerik.Windows.Controls.GridView;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
  /// <summary>
  /// Interaction logic for RemindUserControl.xaml
  /// </summary>
  public partial class RemindUserControl : UserControl
  {
    #region members
    /// <summary>
    /// Raised with the grid as sender when a row cell is double-clicked while a task is selected.
    /// </summary>
    public EventHandler SelectedTaskChanged;

    /// <summary>
    /// Raised after UpdateTask saves a task without hitting one of its handled exceptions.
    /// </summary>
    public EventHandler TaskUpdated;

    private static readonly ILog Logger = LogManager.GetLogger(typeof(TaskDetails));

    private TaskAccessProvider _taskRepository;

    private IAlarmRepository _alarmRepository;

    /// <summary>
    /// Holds the tasks still shown, and snoozed tasks are removed from it. It is null until
    /// Initialize runs, so the CurrentTask setter and snoozing both need Initialize first.
    /// </summary>
    private ObservableCollection<IAbstractTask> _currentTasks;

    private IRecordLinkService _recordLinkService;
    #endregion

    /// <summary>
    /// Occurs when the control requests to be closed.
    /// </summary>
    public event System.EventHandler CloseRequested;

    #region constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="RemindUserControl"/> class.
    /// </summary>
    public RemindUserControl()
    {
      if (Logger.IsDebugEnabled)
        Logger.Debug("Create RemindUserControl instance");
      InitializeComponent();
      // Stays hidden until Initialize has data to show.
      this.Visibility = Visibility.Collapsed;
    }
    #endregion

    #region public methods
    public void Initialize(IList<IAbstractTask> tasks, TaskAccessProvider taskRepository, IAlarmRepository alarmRepository, IRecordLinkService recordLinkService)
    {
      if (tasks != null)
      // conversion from DataCollection<IAbstractTask> to _currentTasks is necessary because ObservableCollection<IAbstractTask> can't convert directly.
      {
        // The collection constructor copies the items, so removing snoozed tasks leaves the
        // caller's list unchanged.
        _currentTasks = new ObservableCollection<IAbstractTask>(tasks);
      }
      else
      {
        _currentTasks = new ObservableCollection<IAbstractTask>();
      }
      _taskRepository = taskRepository;
      _alarmRepository = alarmRepository;
      _recordLinkService = recordLinkService;

      this.DataContext = _currentTasks;
      // The task is selected now and again once the grid has loaded, because SelectTaskNewInList
      // selects rows through ScrollIntoViewAsync.
      RadGridRemindList.Loaded += RadGridRemindList_Loaded;
      SelectTaskNewInList();

      cmbSnoozeTime.SelectedItem = SnoozeTime.TenMinutes;

      // The date picker defaults to ten minutes from now.
      dtpRemindTime.SelectedValue = DateTime.Now.AddMinutes(10);
      // This is set after both pickers, so the relative option ends up chosen even if their
      // selection handlers switched the radio buttons.
      rbRemindIn.IsChecked = true;
      
      this.Visibility = Visibility.Visible;
    }

    /// <summary>
    /// The getter returns null when the grid has no selection or the selected item is not an
    /// IAbstractTask. The setter rejects null and tasks not in the list. It then marks the row
    /// selected in a callback after scrolling, so reading the getter right after setting can still
    /// return the previous task.
    /// </summary>
    public IAbstractTask CurrentTask
    {
      get
      {
        if (RadGridRemindList == null)
          return null;
        if (RadGridRemindList.SelectedItem == null)
          return null;

        return RadGridRemindList.SelectedItem as IAbstractTask;
      }
      set
      {
        if (value == null)
          throw new ArgumentNullException("value", "value is null.");
        if (!_currentTasks.Contains(value))
          throw new ApplicationException(String.Format("The task {0} is not contained in _currentTasks list.", value));

        RadGridRemindList.ScrollIntoViewAsync(value, (f) =>
        {
          (f as GridViewRow).IsSelected = true;
        });
      }
    }

    #endregion

    #region private methods
    /// <summary>
    /// Updates the specified task.
    /// </summary>
    /// <param name="task">The task.</param>
    private void UpdateTask(IAbstractTask task)
    {
      const string dbg_cnst_MethodName = "UpdateTask";
      if (Logger.IsDebugEnabled) Logger.DebugFormat("Entry {0}. Parameter: task {1}", dbg_cnst_MethodName, task);

      try
      {
        // The exceptions handled below are shown to the user and not rethrown, and TaskUpdated is
        // skipped for them. Any other exception reaches the caller.
        task.Update(_alarmRepository, _taskRepository);
        if (TaskUpdated != null)
          TaskUpdated(this, null);
      }
      catch (TaskChangedByAnotherUserException tcbauex)
      {
        Logger.WarnFormat("Task {0} changed by another user", task);
        MessageBox.Show(tcbauex.Message, Strings.ApplicationTitle, MessageBoxButton.OK);
      }
      catch (TaskNotFoundException)
      {
        Logger.WarnFormat("Task {0} not found", task);
        MessageBox.Show(Strings.MsgBox_ChangesDiscarded, Strings.ApplicationTitle, MessageBoxButton.OK);
      }
      catch (FieldContentDoesNotMatchConditionException fcdmcex)
      {
        Logger.WarnFormat("Task {0} field {1} content does not match condition: {2}", task, fcdmcex.FieldName, fcdmcex.Message);
        MessageBox.Show(fcdmcex.Message, Strings.ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
      }

      const string log_cnst_MethodLeft = "Leave {0}.";
      if (Logger.IsDebugEnabled)
        Logger.Debug(String.Format(log_cnst_MethodLeft, dbg_cnst_MethodName));
    }

    private void SelectTaskNewInList()
    {
      if (Logger.IsDebugEnabled) Logger.DebugFormat("Called SelectNewInListTask()");
      // Prefers the first task flagged IsNewInList and falls back to the first task. An empty list
      // leaves the selection unchanged.
      if (_currentTasks.Count > 0)
      {
        IAbstractTask abstractTaskNewInList = _currentTasks.Where(p => p.IsNewInList == true).FirstOrDefault();
        if (abstractTaskNewInList != null)
          CurrentTask = abstractTaskNewInList;
        else
          CurrentTask = _currentTasks[0];
      }
      if (Logger.IsDebugEnabled) Logger.DebugFormat("Leaved SelectNewInListTask()");
    }

    private void CloseRequest()
    {
      if (Logger.IsDebugEnabled) Logger.DebugFormat("Called CloseRequest()");
      if (CloseRequested != null)
        CloseRequested(this, EventArgs.Empty);
    }
    #endregion

    #region event handlers
    // called from XAML
    private void Snooze_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      const string logEntry_Method = "Entry Snooze...";
      if (Logger.IsDebugEnabled) Logger.Debug(logEntry_Method);
      try
      {
        DateTime snoozeDate;
        if (rbRemindIn.IsChecked == true)
        {
          // The combo box value's text is parsed as a SnoozeTime name, and its numeric value is
          // used as a number of minutes.
          int intSnoozeTime = (int)(SnoozeTime)Enum.Parse(typeof(SnoozeTime), cmbSnoozeTime.SelectedValue.ToString());
          snoozeDate = DateTime.Now.AddMinutes(intSnoozeTime);
        }
        else
        {
          // If no date is chosen, reading Value on the empty nullable throws. The catch below logs
          // it and shows the error window.
          snoozeDate = dtpRemindTime.SelectedValue.Value;
        }

        IAbstractTask firstSelectedTask;
        IAbstractTask firstUnselectedTask = null;

        // Expected to be the same list that Initialize set as DataContext, so indexes here match
        // _currentTasks after removals.
        IList<IAbstractTask> abstractTaskCollection = RadGridRemindList.DataContext as IList<IAbstractTask>;
        // The index is taken before any removal, so the row that moves into this position can be
        // reselected afterwards.
        int firstSelectedIndex = abstractTaskCollection.IndexOf(CurrentTask);

        // Each pass snoozes, saves and removes the first selected task. The loop relies on each
        // removal also taking that task out of SelectedItems. A task whose save fails with a
        // handled exception is still removed from the list.
        while (RadGridRemindList.SelectedItems.Count > 0)
        {
          firstSelectedTask = RadGridRemindList.SelectedItems[0] as IAbstractTask;
          firstSelectedTask.RemindTime = snoozeDate;
          UpdateTask(firstSelectedTask);
          _currentTasks.Remove(firstSelectedTask);          
        }

        // Reselects the row that moved into the old position. If the list got shorter than that
        // index, the last row is used: with 5 tasks, index 4 and two snoozed, 3 remain and
        // index 2 is picked.
        if (_currentTasks.Count > firstSelectedIndex)
          firstUnselectedTask = abstractTaskCollection[firstSelectedIndex];
        else if (_currentTasks.Count > 0)
          firstUnselectedTask = abstractTaskCollection[_currentTasks.Count - 1];

        // This is null only when no tasks remain, in which case the control hides and asks to be
        // closed.
        if (firstUnselectedTask != null)
        {
          RadGridRemindList.SelectedItem = firstUnselectedTask;
          RadGridRemindList.ScrollIntoView(firstUnselectedTask);
        }
        else
        {
          this.Visibility = Visibility.Collapsed;
          CloseRequest();
        }
      }
      catch (Exception ex)
      {
        Logger.Error("Exception at Snooze_Executed:", ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    // called from XAML
    private void Snooze_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      // Snoozing needs a selected task that has either its remind date or its end date enabled.
      e.CanExecute = CurrentTask != null && (CurrentTask.IsRemindDateEnabled || CurrentTask.IsEndDateEnabled);
    }

    // called from XAML
    private void ShowTaskInApplication_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      // Enabled only when Initialize received a link service.
      e.CanExecute = (_recordLinkService != null);
    }

    // called from XAML
    private void ShowTaskInApplication_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      const string dbg_cnst_MethodName = "ShowTaskInApplication_Executed";
      if (Logger.IsDebugEnabled) Logger.Debug(String.Format("Entry {0}", dbg_cnst_MethodName));

      try
      {
        if (Logger.IsDebugEnabled) Logger.Debug("Select the task of the record link.");

        // The clicked button's row becomes the selection even when the parameter turns out not to
        // be a usable link.
        IAbstractTask parentTask = (e.OriginalSource as Button).DataContext as IAbstractTask;
        RadGridRemindList.SelectedItem = parentTask;

        // A missing parameter, a non-RecordLink parameter and an empty link are each only logged.
        if (e.Parameter == null || !(e.Parameter is RecordLink))
        {
          if (Logger.IsDebugEnabled) Logger.Debug(String.Format("Called {0} but has no RecordLink or task has no valid RecordLink.", dbg_cnst_MethodName));
          return;
        }
        RecordLink recordLink = e.Parameter as RecordLink;

        if (!recordLink.IsEmpty)
        {
          _recordLinkService.ShowInApplication(recordLink);
        }
        else
        {
          if (Logger.IsDebugEnabled) Logger.Debug("RecordLink is empty.");
        }
      }
      catch (Exception ex)
      {
        Logger.Error(String.Format("Exception at {0}:", dbg_cnst_MethodName), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    // called from XAML
    private void Close_Click(object sender, RoutedEventArgs e)
    {
      this.Visibility = Visibility.Collapsed;
      CloseRequest();
    }

    // called from XAML
    private void CheckBox_Click(object sender, RoutedEventArgs e)
    {

      GridViewRow currentRow = (e.OriginalSource as FrameworkElement).ParentOfType<GridViewRow>();
      if (currentRow != null)
      {
        // Clearing the selection first leaves the clicked row as the only selected and current
        // row, so CurrentTask below is that row's task.
        RadGridRemindList.SelectedItem = null;
        currentRow.IsSelected = currentRow.IsCurrent = true;
      }

      // Saves the task right away, which can raise TaskUpdated or show a conflict or validation
      // message.
      UpdateTask(CurrentTask);
    }

    private void RadGridRemindList_Loaded(object sender, RoutedEventArgs e)
    {
      SelectTaskNewInList();
    }



    // called from XAML
    private void RadGridRemindList_MouseDoubleClick(object sender, MouseButtonEventArgs e)
    {
      FrameworkElement source = e.OriginalSource as FrameworkElement;
      // Only double-clicks inside a grid cell count, either directly in a cell or on a Border
      // inside one. Clicks elsewhere are ignored.
      if (source.Parent is GridViewCell || (source is Border && (source as Border).ParentOfType<GridViewCell>() != null))
      {
        if (CurrentTask != null && SelectedTaskChanged != null)
          SelectedTaskChanged(sender, e);
      }
    }

    private void dtpRemindTime_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // Picking a date closes the drop-down and switches to the absolute remind time.
      dtpRemindTime.IsDropDownOpen = false;
      rbRemindOn.IsChecked = true;
    }

    private void cmbSnoozeTime_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // Choosing a snooze duration makes the relative option active again.
      rbRemindIn.IsChecked = true;
    }
    #endregion
  }
}
