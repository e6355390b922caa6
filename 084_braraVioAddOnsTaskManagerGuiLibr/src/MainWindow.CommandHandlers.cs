/*
 * Routed-command and event handlers for the task manager's main window, sharing the fields,
 * properties and helpers of the other parts of this partial class. The CanExecute handlers enable
 * commands from current state such as the selected task, the filter, the responsible box or the
 * alarm repository. Most Executed handlers log entry when debug logging is on, do their work in a
 * try block, and log and show ErrorWindow on failure. Filter commands change _filter, whose
 * FilterChanging handler deals with a dirty task first and whose FilterChanged handler saves the
 * settings and refreshes tasks. Grid selection rebinds the detail panels to CurrentTask, and
 * window moves and resizes share one timer that delays saving the profile.
 */
using System;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

#region log4net section

using log4net;

#endregion

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
	  #region CommandHandlers

	  private void ShowRemindWindow_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowRemindWindow_Executed");
			}

			try
			{
				// TasksToRemind runs first, so an exception from either building the list or
				// showing the window goes to the same catch.
				this.ShowRemindWindow(this.TasksToRemind());
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowRemindWindow_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

	  /// <summary>
	  /// Switching the view is always allowed.
	  /// </summary>
	  private void CompactView_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

	  /// <summary>
	  /// Toggles between the Normal and Compact profiles, then fills the priority, category, state
	  /// and percent combo boxes of the details panel that belongs to the new profile. The
	  /// selection handler only fills the panel of the profile active at the time, so without this
	  /// step the newly shown panel would have empty lists. A profile other than these two only
	  /// gets the save.
	  /// </summary>
	  private void CompactView_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry CompactView_Executed");
			}

			try
			{
				// The layout of the profile being left is saved before the other one is loaded, so
				// it is not lost.
				this.SaveProfile();
				
				switch (_currentProfile)
				{
					case ProfileEnum.Normal:
						LoadProfile(ProfileEnum.Compact);
						// Errors while filling the combo boxes are ignored, so the profile switch
						// already done stands; the outer catch only sees failures from saving or
						// loading the profile.
						try
						{
							if (CurrentTask != null)
							{
								TaskDetailsCompact.cmbPriority.ItemsSource = CurrentTask.GetPriorityList(_persistVarRepository);
								TaskDetailsCompact.cmbCategories.ItemsSource = 
									CurrentTask.GetCategoryList(_persistVarRepository);
								TaskDetailsCompact.cmbState.ItemsSource = CurrentTask.GetStatusItems(_persistVarRepository, _userRepository.GetCurrentUser());
								TaskDetailsCompact.cmbDoneInPercent.ItemsSource = CurrentTask.GetPercentItems();
							}
						}
						catch
						{
						}
						break;
					case ProfileEnum.Compact:
						LoadProfile(ProfileEnum.Normal);
						try
						{
							if (CurrentTask != null)
							{
								TaskDetails.cmbPriority.ItemsSource = CurrentTask.GetPriorityList(_persistVarRepository);
								TaskDetails.cmbCategories.ItemsSource = 
									CurrentTask.GetCategoryList(_persistVarRepository);
								TaskDetails.cmbState.ItemsSource = CurrentTask.GetStatusItems(_persistVarRepository, _userRepository.GetCurrentUser());
								TaskDetails.cmbDoneInPercent.ItemsSource = CurrentTask.GetPercentItems();
							}
						}
						catch
						{
						}
						break;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at CompactView_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void MarkAsReadUnread_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// The pattern test is false for null and for any selected item that is not a
			// Model.Task, so other task kinds cannot use this command.
			e.CanExecute = CurrentTask is Model.Task;
		}

		private void MarkAsReadUnread_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				if (Logger.IsDebugEnabled)
				{
					Logger.Debug("Entry MarkAsReadUnread_Executed.");
				}

				// Non-Model.Task selections do nothing here, which matches the CanExecute test.
				var task = CurrentTask as Model.Task;
				if (task != null)
				{
					this.SetTaskAsReadUnread(task);
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at MarkAsReadUnread_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void SelectCurrentUser_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// The checks short-circuit in order, so the filter's user and the repository are never
			// dereferenced when null. Users are compared by Name, so the command is disabled as
			// soon as the filter already shows a user whose name equals the current user's.
			e.CanExecute = _filter != null && _filter.ShowForResponsibleUser != null
				&& _userRepository != null
				&& _filter.ShowForResponsibleUser.Name != _userRepository.GetCurrentUser().Name;
		}

		private void SelectCurrentUser_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				if (Logger.IsDebugEnabled)
				{
					Logger.Debug("Entry SelectCurrentUser_Executed.");
				}

				_filter.ShowForResponsibleUser = _userRepository.GetCurrentUser();
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at SelectCurrentUser_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void CompactAlarmDetails_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// A details row of height 0 (details hidden) disables the command.
			e.CanExecute = gridRowTaskDetailsHeight.Height.Value > 0;
		}

		/// <summary>
		/// Flips the compact flag, applies it to the alarm details view and saves the profile so
		/// the choice persists. There is no try block here, so exceptions reach WPF directly.
		/// </summary>
		private void CompactAlarmDetails_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			CompactAlarmDetails = !CompactAlarmDetails;
			ChangeAlarmDetailsCompactView();
			SaveProfile();
		}

		private void UserSettings_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		/// <summary>
		/// Opens the settings dialog modally and, after it closes, copies the reminder location and
		/// check period and reconfigures both timers. A period of 0 stops a timer. Any other value
		/// becomes its interval in minutes, and the timer is started if it was stopped. For
		/// example, a refresh period of 5 sets a 5-minute interval.
		/// </summary>
		private void UserSettings_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry UserSettings_Executed");
			}

			try
			{
				// The dialog gets the containing window as owner when one exists; otherwise it is
				// centred on screen.
				var owner = Window.GetWindow(this);
				TaskManagerSettings settings = new TaskManagerSettings(_userPropertyRepository);
				if (owner != null)
				{
					settings.Owner = owner;
				}
				else
				{
					settings.WindowStartupLocation = WindowStartupLocation.CenterScreen;
				}
				settings.ShowDialog();
				// The values are read after ShowDialog returns, whatever the dialog result was.
				_reminderLocation = settings.ReminderLocation;
				_remindFilter.ReminderCheckPeriod = settings.ReminderCheckPeriod;
				// The checks below read _refreshPeriod and _reminderCheckPeriod, so
				// GetTimerPeriods must run before them.
				GetTimerPeriods();
				if (_refreshPeriod == 0)
				{
					_timerRefreshTasks.Stop();
				}
				else
				{
					_timerRefreshTasks.Interval = TimeSpan.FromMinutes(_refreshPeriod);
					// Start is only called on a stopped timer; a running timer keeps running with
					// its new interval.
					if (!_timerRefreshTasks.IsEnabled)
					{
						_timerRefreshTasks.Start();
					}
				}
				if (_reminderCheckPeriod == 0)
				{
					_timerReminderCheck.Stop();
				}
				else
				{
					_timerReminderCheck.Interval = TimeSpan.FromMinutes(_reminderCheckPeriod);
					if (!_timerReminderCheck.IsEnabled)
					{
						_timerReminderCheck.Start();
					}
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at UserSettings_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void RepeatTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// HasCurrentTask is tested first, so CanUserRepeat is never read on a null task.
			e.CanExecute = HasCurrentTask && CurrentTask.CanUserRepeat;
		}

		private void RepeatTask_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			try
			{
				if (Logger.IsDebugEnabled)
				{
					Logger.Debug("Entry RepeatTask_Executed.");
				}

				// A task without a recurring parent opens RepeatControl to define a new recurrence
				// from it. A task that already belongs to a recurrence loads its parent from the
				// repository and opens RepeatTaskEditControl, so that future occurrences can be
				// edited.
				if (CurrentTask.RecurringParentId == Guid.Empty)
				{
					TextBlockRepeatTaskTitle.Text = Library.Resources.Globalization.Strings.Label_SettingsForRecurringTasks;
					RepeatControl.Initialize((Model.ITask)CurrentTask);
					// The handler is removed before it is added, so each run keeps one subscription.
					RepeatControl.CreateRecurringTask -= RepeatControl_CreateRecurringTaskDefinition;
					RepeatControl.CreateRecurringTask += RepeatControl_CreateRecurringTaskDefinition;
					RepeatControl.Visibility = Visibility.Visible;
				}
				else
				{
					TextBlockRepeatTaskTitle.Text = Library.Resources.Globalization.Strings.Label_SettingsForFutureRecurringTasks;

					var recurringParentTask = _taskRepository.GetById(CurrentTask.RecurringParentId);
					RepeatTaskEditControl.Initialize(recurringParentTask, _userRepository, _recordLinkService, _persistVarRepository, _taskRepository, _alarmRepository);
					RepeatTaskEditControl.UpdateRecurringTask -= RepeatTaskEditControl_UpdateRecurringTask;
					RepeatTaskEditControl.UpdateRecurringTask += RepeatTaskEditControl_UpdateRecurringTask;
					RepeatTaskEditControl.Visibility = Visibility.Visible;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at RepeatTask_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}


	    private void ColumnChooser_CanExecute(object sender, CanExecuteRoutedEventArgs e)
	    {
	        // The column chooser is initialized with the grid in DataGridTasks_Loaded; until then
	        // the command stays disabled.
	        e.CanExecute = ColumnChooserView.ClassInitialized;
	    }

        private void ColumnChooser_Executed(object sender, ExecutedRoutedEventArgs e)
	    {
	        if (Logger.IsDebugEnabled)
	        {
	            Logger.Debug("Entry ColumnChooser_Executed");
	        }

	        try
	        {
	            ColumnChooserView.Visibility = Visibility.Visible;
	        }
	        catch (Exception ex)
	        {
	            Logger.Error("Exception at ColumnChooser_Executed:", ex);
	            ErrorWindow.ShowErrorWindow(ex);
	        }
	    }

        private void InvalidAlarmsInfo_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Enabled only when the repository exists and holds at least one invalid alarm.
            e.CanExecute = _alarmRepository != null && _alarmRepository.InvalidAlarms.Count > 0;
        }

	    private void InvalidAlarmsInfo_Executed(object sender, ExecutedRoutedEventArgs e)
	    {
	        if (Logger.IsDebugEnabled)
	        {
	            Logger.Debug("Entry InvalidAlarmsInfo_Executed");
	        }

	        try
	        {
	            // The dialog is modal and owned by this window, so it stays above it.
	            var form = new InvalidAlarmsWindow(_alarmRepository.InvalidAlarms)
	            {
	                Owner = this
	            };
	            form.ShowDialog();
	        }
	        catch (Exception ex)
	        {
	            Logger.Error("Exception at InvalidAlarmsInfo_Executed:", ex);
	            ErrorWindow.ShowErrorWindow(ex);
	        }
	    }


        private void AppInfo_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The about dialog is always available.
            e.CanExecute = true;
        }

	    private void AppInfo_Executed(object sender, ExecutedRoutedEventArgs e)
	    {
	        if (Logger.IsDebugEnabled)
	        {
	            Logger.Debug("Entry AppInfo_Executed");
	        }

	        try
	        {
	            AboutWindow dlg = new AboutWindow();
	            dlg.ShowDialog();
	        }
	        catch (Exception ex)
	        {
	            Logger.Error("Exception at AppInfo_Executed:", ex);
	            ErrorWindow.ShowErrorWindow(ex);
	        }
	    }

        #endregion

		#region Eventhandler for controls

		/// <summary>
		/// When a selection change removes a task, the filter is not changing and a task is
		/// current, the removed task goes through CheckWriteTask. If no update is in progress and
		/// that check fails, the removed task is made current again and the handler returns before
		/// any rebinding. Otherwise all detail panels are bound to the new task, its combo lists
		/// are filled, and a task that meets the read rules is marked read on a background thread.
		/// </summary>
		private void radGridView1_SelectionChanged(object sender, Telerik.Windows.Controls.SelectionChangeEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry radGridView1_SelectionChanged");
			}

			try
			{
				if (e.RemovedItems.Count > 0 && !_filter.IsFilterChanging && CurrentTask != null)
				{
					// Only the first removed item is checked.
					var removedTask = (Model.IAbstractTask)e.RemovedItems[0];
					if (!_updateProgress && !CheckWriteTask(removedTask))
					{
						this.CurrentTask = removedTask;
						return;
					}
				}

				// The normal, compact and alarm panels all get the same DataContext, including the
				// one hidden by the current profile.
				TaskDetails.DataContext = CurrentTask;
				TaskDetailsCompact.DataContext = CurrentTask;
				AlarmDetails.DataContext = CurrentTask;
				ChangeAlarmDetailsCompactView();

				// Only the panel of the active profile gets its combo lists; CompactView_Executed
				// fills the other panel when the profile switches.
				if (CurrentTask != null)
				{
					if (_currentProfile == ProfileEnum.Normal)
					{
						TaskDetails.cmbPriority.ItemsSource = CurrentTask.GetPriorityList(_persistVarRepository);
						TaskDetails.cmbCategories.ItemsSource = CurrentTask.GetCategoryList(_persistVarRepository);
						TaskDetails.cmbState.ItemsSource = CurrentTask.GetStatusItems(_persistVarRepository, _userRepository.GetCurrentUser());
						TaskDetails.cmbDoneInPercent.ItemsSource = CurrentTask.GetPercentItems();
					}
					else if (_currentProfile == ProfileEnum.Compact)
					{
						TaskDetailsCompact.cmbPriority.ItemsSource = CurrentTask.GetPriorityList(_persistVarRepository);
						TaskDetailsCompact.cmbCategories.ItemsSource = CurrentTask.GetCategoryList(_persistVarRepository);
						TaskDetailsCompact.cmbState.ItemsSource = CurrentTask.GetStatusItems(_persistVarRepository, _userRepository.GetCurrentUser());
						TaskDetailsCompact.cmbDoneInPercent.ItemsSource = CurrentTask.GetPercentItems();
					}
				}

				// Any earlier mark-read thread is stopped before a new one is considered, so
				// _thread tracks at most one.
				if (_thread != null)
				{
					_thread.Abort();
				}
				var readTask = CurrentTask as Model.Task;

				if (readTask != null && readTask.UnRead)
				{
					// An unread task is marked read when the current user is responsible and its
					// Status string is not Completed, or when the current user created it and it
					// is 100 percent done. For example, a task created by the current user and
					// finished by someone else is marked read on selection; a completed task
					// assigned to the current user stays unread.
					if ((readTask.Responsible.Equals(_userRepository.GetCurrentUser()) && readTask.Status != Model.Status.Completed.ToString()) ||
						(readTask.CreatedBy.Equals(_userRepository.GetCurrentUser()) && readTask.DoneInPercent == 100))
					{
						// The background flag keeps the thread from holding the process open, and
						// the task is handed over as the start argument.
						_thread = new Thread(MarkTaskAsRead);
						_thread.Name = "MarkTaskAsRead";
						_thread.IsBackground = true;
						_thread.Start(readTask);
					}
				}
			}
			catch (Exception ex)
			{
				Logger.Error(string.Format("radGridView1_SelectionChanged: Exception at task {0}", CurrentTask), ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		/// <summary>
		/// Renames the third item from the end of the context menu to "mark as read" or "mark as
		/// unread" according to the selected task. The rename depends on position, so adding or
		/// moving items near the end of the menu changes which item is renamed. Selections that are
		/// not a Model.Task leave the header as it was.
		/// </summary>
		private void GridContextMenu_Opened(object sender, RoutedEventArgs e)
		{
			var task = CurrentTask as Model.Task;
			if (task == null)
			{
				return;
			}

			// The cast throws if the sender is not a ContextMenu, so the null check below only
			// catches a null sender.
			var menu = (ContextMenu)sender;

			if (menu != null)
			{
				if (task.UnRead)
				{
					((MenuItem)(menu.Items[(menu.Items.Count - 3)])).Header = Library.Resources.Globalization.Strings.MenuItem_MarkAsRead;
				}
				else
				{
					((MenuItem)(menu.Items[(menu.Items.Count - 3)])).Header = Library.Resources.Globalization.Strings.MenuItem_MarkAsUnread;
				}
			}
		}

		/// <summary>
		/// A right-click selects the row under the pointer and makes it current before the context
		/// menu opens, so menu commands act on that row. ParentOfType walks up from the clicked
		/// element to its GridViewRow; clicks outside a row leave the selection alone.
		/// </summary>
		private void DataGridTasks_MouseRightButtonDown(object sender, MouseButtonEventArgs e)
		{
			var row = (e.OriginalSource as FrameworkElement).ParentOfType<GridViewRow>();
			if (row != null)
			{
				row.IsSelected = row.IsCurrent = true;
			}
		}

		private void DataGridTasks_MouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			// Nothing happens until task data has been loaded.
			if (_data == null)
			{
				return;
			}

			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry DataGridTasks_MouseDoubleClick");
			}

			try
			{
				var item = e.OriginalSource as FrameworkElement;
				// A click source that is neither a cell child nor a Border inside a cell is
				// ignored.
				if ((item.Parent is GridViewCell) || ((item is Border) && (item as Border).ParentOfType<GridViewCell>() != null))
				{
					if (CurrentTask != null)
					{
						// The record is opened only when the task has a non-empty linked record
						// and record linking is enabled for it; otherwise only a debug message is
						// written.
						if (!CurrentTask.LinkedRecord.IsEmpty && CurrentTask.IsRecordLinkEnabled)
						{
							_recordLinkService.ShowInApplication(CurrentTask.LinkedRecord);
						}
						else
						{
							if (Logger.IsDebugEnabled)
							{
								Logger.Debug("LinkedRecord is empty or cannot be shown in OrgData.");
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at DataGridTasks_MouseDoubleClick:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		/// <summary>
		/// Column order is saved only in the Normal profile, so changes made in the compact layout
		/// are not stored. Any error while saving is ignored.
		/// </summary>
		private void DataGridTasks_ColumnReordered(object sender, Telerik.Windows.Controls.GridViewColumnEventArgs e)
		{
			try
			{
				if (_currentProfile == ProfileEnum.Normal)
				{
					_dataGridTasksSettings.SaveToStorage();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Column widths follow the same rule: stored only in the Normal profile, with errors
		/// ignored.
		/// </summary>
		private void DataGridTasks_ColumnWidthChanged(object sender, Telerik.Windows.Controls.ColumnWidthChangedEventArgs e)
		{
			try
			{
				if (_currentProfile == ProfileEnum.Normal)
				{
					_dataGridTasksSettings.SaveToStorage();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Grouping changes follow the same rule as column order and width.
		/// </summary>
		private void DataGridTasks_Grouped(object sender, Telerik.Windows.Controls.GridViewGroupedEventArgs e)
		{
			try
			{
				if (_currentProfile == ProfileEnum.Normal)
				{
					_dataGridTasksSettings.SaveToStorage();
				}
			}
			catch
			{
			}
		}
	    #endregion

        #region CommandHandlers

		private void ShowCompleteTasks_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// Enabled when a filter exists and user, group or delegated tasks are shown, or when a
			// responsible group with a non-empty name is set.
			e.CanExecute = _filter != null && (_filter.ShowUserTasks || _filter.ShowGroupTasks || _filter.ShowDelegatedTasks || 
				(_filter.ShowForResponsibleGroup != null && !string.IsNullOrEmpty(_filter.ShowForResponsibleGroup.Name)));
		}

		private void ShowCompleteTasks_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowCompleteTasks_Executed.");
			}

			try
			{
				_filter.ToggleShowCompletedTasks();
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowCompleteTasks_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUserTasks_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			// The command stays disabled until the responsible box exists.
			if (tabbedBoxFilterResponsible == null)
			{
				e.CanExecute = false;
				return;
			}

			e.CanExecute = true;
		}

		private void ShowUserTasks_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUserTasks_Executed.");
			}

			try
			{
				_filter.ToggleShowUserTasks();
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUserTasks_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowGroupTasks_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			if (tabbedBoxFilterResponsible == null)
			{
				e.CanExecute = false;
				return;
			}

			e.CanExecute = true;
		}

		private void ShowGroupTasks_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowGroupTasks_Executed.");
			}

			try
			{
				_filter.ToggleShowGroupTasks();
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowGroupTasks_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowDelegatedTasks_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			if (tabbedBoxFilterResponsible == null)
			{
				e.CanExecute = false;
				return;
			}

			// Delegated tasks can only be toggled while a user, not a group, is selected in the
			// responsible box.
			e.CanExecute = tabbedBoxFilterResponsible.SelectedType == TabbedComboBoxControl.TabbedCombobox.SelectionType.User;
		}

		private void ShowDelegatedTasks_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowDelegatedTasks_Executed.");
			}

			try
			{
				_filter.ToggleShowDelegatedTasks();
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowDelegatedTasks_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUpcomingTasksAll_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void ShowUpcomingTasksAll_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUpcomingTasksAll_Executed.");
			}

			try
			{
				// ShowUpcomingTasks is set to 0 only when the All option is not already active;
				// choosing it again changes nothing.
				if (!_filter.UpcomingTasksAll)
				{
					_filter.ShowUpcomingTasks = 0;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUpcomingTasksAll_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUpcomingTasksToday_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void ShowUpcomingTasksToday_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUpcomingTasksToday_Executed.");
			}

			try
			{
				// Acts as a toggle: if Today is active it goes back to 0, the value the All
				// command sets, and otherwise it is set to -1.
				if (_filter.UpcomingTasksToday)
				{
					_filter.ShowUpcomingTasks = 0;
				}
				else
				{
					_filter.ShowUpcomingTasks = -1;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUpcomingTasksToday_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUpcomingTasksNextWeek_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void ShowUpcomingTasksNextWeek_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUpcomingTasksNextWeek_Executed.");
			}

			try
			{
				// Same toggle as Today: NextWeek active gives 0, otherwise 7.
				if (_filter.UpcomingTasksNextWeek)
				{
					_filter.ShowUpcomingTasks = 0;
				}
				else
				{
					_filter.ShowUpcomingTasks = 7;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUpcomingTasksNextWeek_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUpcomingTasksNextMonth_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void ShowUpcomingTasksNextMonth_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUpcomingTasksNextMonth_Executed.");
			}

			try
			{
				// Same toggle: NextMonth active gives 0, otherwise 30.
				if (_filter.UpcomingTasksNextMonth)
				{
					_filter.ShowUpcomingTasks = 0;
				}
				else
				{
					_filter.ShowUpcomingTasks = 30;
				}
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUpcomingTasksNextMonth_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		private void ShowUpcomingTasksUserDefined_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = true;
		}

		private void ShowUpcomingTasksUserDefined_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry ShowUpcomingTasksUserDefined_Executed.");
			}

			try
			{
				// The user-defined value is copied every time; this command does not toggle.
				_filter.ShowUpcomingTasks = _filter.UpcomingTasksUserDefValue;
			}
			catch (Exception ex)
			{
				Logger.Error("Exception at ShowUpcomingTasksUserDefined_Executed:", ex);
				ErrorWindow.ShowErrorWindow(ex);
			}
		}

		#endregion

		#region EventHandler for TabbedComboBox

		private void tabbedBoxFilterResponsible_SelectionChanged(object sender, TabbedComboBoxControl.SelectionChangedEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry tabbedBoxFilterResponsible_SelectionChanged.");
			}

			// When a group is chosen, user tasks are turned off, group tasks on and delegated
			// tasks off, each by calling its toggle handler only when the state differs. When a
			// user is chosen, only user tasks are forced on. The handlers are passed null
			// arguments because they do not read them.
			if (tabbedBoxFilterResponsible.SelectedType == TabbedComboBoxControl.TabbedCombobox.SelectionType.Group)
			{
				// Only group tasks allowed...
				if (_filter.ShowUserTasks)
				{
					ShowUserTasks_Executed(sender, null);
				}
				if (!_filter.ShowGroupTasks)
				{
					ShowGroupTasks_Executed(sender, null);
				}
				if (_filter.ShowDelegatedTasks)
				{
					ShowDelegatedTasks_Executed(sender, null);
				}
			}
			else
			{
				if (!_filter.ShowUserTasks)
				{
					ShowUserTasks_Executed(sender, null);
				}
			}

			if (_currentTasks != null)
			{
				// Once tasks exist, reloading the stored grid layout is queued on the dispatcher
				// instead of run inline, so it happens after this handler and the filter toggles
				// above have returned.
				Dispatcher.BeginInvoke((Action)(() =>
				{
					_dataGridTasksSettings.LoadFromStorage();
				}));
			}
		}

		#endregion

        #region EventHandler for controls

		private void _filter_FilterChanged(object sender, EventArgs e)
		{
			// Every filter change is saved before the task list is refreshed.
			_filter.SaveFilterSettings();

			RefreshTasks();
		}

		/// <summary>
		/// Runs before a filter change and returns at once when no task is selected. For a dirty
		/// task the user is asked whether to save it: Yes inserts or updates the task, and No
		/// clears the grid selection. Exceptions are logged and rethrown to the code that raised
		/// the event instead of being shown here.
		/// </summary>
		private void _filter_FilterChanging(object sender, Model.EventArguments.FilterChangingEventArgs e)
		{
			if (Logger.IsDebugEnabled)
			{
				Logger.Debug("Entry _filter_FilterChanging.");
			}

			try
			{
				if (CurrentTask == null)
				{
					return;
				}

				if (CurrentTask.IsDirty == true)
				{
					MessageBoxResult result = MessageBox.Show(string.Format(Library.Resources.Globalization.Strings.MsgBox_AskSave, CurrentTask.Subject),
					  Library.Resources.Globalization.Strings.ApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question);

					switch (result)
					{
						case MessageBoxResult.Yes:
							if (Logger.IsDebugEnabled)
							{
								Logger.Debug("Save task before filter change. Insert or update dirty task.");
							}
							this.TaskInsertUpdate(CurrentTask);
							break;
						case MessageBoxResult.No:
							if (Logger.IsDebugEnabled)
							{
								Logger.Debug("No save task before filter change. Set no selected item in DataGridTasks.");
							}
							this.DataGridTasks.SelectedItem = null;
							break;
						case MessageBoxResult.Cancel:
							if (Logger.IsDebugEnabled)
							{
								Logger.Debug("Cancel filter change.");
							}
							e.Cancel = true;
							break;
					}
				}
			}
			catch (Exception ex)
			{
				Logger.Error(string.Format("_filter_FilterChanging: Exception at task {0}", CurrentTask), ex);
				throw;
			}
		}

		private void categoryFilter_Click(object sender, RoutedEventArgs e)
		{
			// Joins the names of the checked categories with "; " in list order; for example, A
			// and C checked give "A; C". With nothing checked the filter gets null.
			string categories = null;
			foreach (var category in CategoryFilterList)
			{
				if (category.IsChecked)
				{
					if (!string.IsNullOrEmpty(categories))
					{
						categories += "; ";
					}
					categories += category.Name;
				}
			}
			_filter.ShowForSpecifiedCategories = categories;
		}

		private void newTask_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			var task = sender as Model.ITask;

			// Only DoneInPercent changes matter. A value of 100 sets DoneBy to the current user;
			// any other value resets it to the empty user, for example 80 clears it.
			if (task.DoneInPercent == 100 && e.PropertyName == "DoneInPercent")
			{
				task.DoneBy = _userRepository.GetCurrentUser();
			}
			else if (e.PropertyName == "DoneInPercent")
			{
				task.DoneBy = Model.User.EmptyUser();
			}
		}

		private void TaskDetails_RefreshTasksRequested(object sender, EventArgs e)
		{
			this.RefreshTasks();
		}

		private void AlarmDetails_SaveTaskRequested(object sender, EventArgs e)
		{
			// Forwards to the save command handler with null arguments.
			SaveTask_Executed(sender, null);
		}


		private void TaskManagerWindow_LocationChanged(object sender, EventArgs e)
		{
			// Each move or resize only restarts the delay timer instead of saving at once.
			SaveProfileWithDelay();
		}

		private void TaskManagerWindow_SizeChanged(object sender, SizeChangedEventArgs e)
		{
			SaveProfileWithDelay();
		}

		/// <summary>
		/// Debounces profile saving. The first call creates a timer with an interval of
		/// SaveProfileTimeout milliseconds and hooks its tick; later calls stop and restart it, so
		/// the countdown starts again on each event. A resize that fires events every 50 ms for a
		/// second therefore leads to a single save, SaveProfileTimeout ms after the last event.
		/// </summary>
		private void SaveProfileWithDelay()
		{
			if (_saveProfileTimer != null)
			{
				_saveProfileTimer.Stop();
				_saveProfileTimer.Start();
			}
			else
			{
				_saveProfileTimer = new System.Windows.Threading.DispatcherTimer();
				_saveProfileTimer.Interval = TimeSpan.FromMilliseconds(SaveProfileTimeout);
				_saveProfileTimer.Tick += _saveProfileTimer_Tick;
				_saveProfileTimer.Start();
			}
		}

		private void _saveProfileTimer_Tick(object sender, EventArgs e)
		{
			// Stopping first makes each burst of changes produce one save instead of repeated
			// saves.
			_saveProfileTimer.Stop();
			SaveProfile();
		}

		private void TaskManagerForm_Loaded(object sender, RoutedEventArgs e)
		{
			// The stored profile is turned into a string and parsed without regard to case; a
			// value that matches no ProfileEnum name makes Enum.Parse throw.
			_currentProfile = (ProfileEnum)Enum.Parse(typeof(ProfileEnum), Properties.Settings.Default.Profile.ToString(), true);
			LoadProfile(_currentProfile);
			SetShowHideTaskDetailsBtnImage();
			// Assigning the property to itself runs its setter with the current value.
			this.CompactAlarmDetails = this.CompactAlarmDetails;
		}

		private void DataGridTasks_Loaded(object sender, RoutedEventArgs e)
		{
            // The column chooser must be initialized with the grid before the ColumnChooser
            // command becomes enabled.
            ColumnChooserView.Initialize(DataGridTasks);
            CreateDataGridTasksFilterDescriptors();
		}
		#endregion

    }

}
