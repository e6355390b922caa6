/*
 * Routes the main window's user gestures and repository notifications to helper methods kept
 * elsewhere in this partial class, such as TaskInsertUpdate, RefreshTasks and
 * CreateNewTaskFromTemplate. The shared state is the _currentTasks list shown by DataGridTasks,
 * plus CurrentTask and _currentProfile, which decide which details panel and pane heights apply.
 * Each error bar stores an ErrorBar object in its text element's DataContext, and the bar's
 * buttons choose an action from that object's retry or details command string. Alarm table changes
 * are applied on the UI dispatcher and merged into _currentTasks one record at a time. Saving a
 * recurring definition stores the definition and creates its first occurrence.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel; // ObservableCollection
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Threading;
using Microsoft.Win32;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Model.EventArguments;
using System.Windows.Controls.Ribbon;

using System.Windows.Automation;
using Hardcodet.Wpf.TaskbarNotification;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : RibbonWindow
    {
        #region EventHandler

        /// <summary>
        /// Occurs when new task from template is clicked.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Input.MouseButtonEventArgs"/> instance containing the event data.</param>
        private void TaskTemplate_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled) { Logger.Debug("Entry TaskTemplate_MouseLeftButtonUp."); }

                // The text of the clicked TextBlock is the template name. If the click came from
                // another element, textBlock is null and the resulting exception is logged and
                // shown by the catch below.
                TextBlock textBlock = e.OriginalSource as TextBlock;
                CreateNewTaskFromTemplate(null, textBlock.Text);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at MenuTaskTemplateList_ItemClick:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        /// <summary>
        /// Occurs when the CheckBox 'Finished' is clicked. Needed to Update DataGrid. Therefore for the clicked line the Row.IsSelected has to be set and the IsDirty-Property updated.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.RoutedEventArgs"/> instance containing the event data.</param>
        private void chkComplete_Click(object sender, RoutedEventArgs e)
        {
            // Walks up from the clicked checkbox to its GridViewRow and makes that row selected
            // and current before saving, so the change is saved for the row that was clicked.
            var clickedRow = ((FrameworkElement)e.OriginalSource).ParentOfType<GridViewRow>();
            if (clickedRow != null)
            {
                clickedRow.IsSelected = clickedRow.IsCurrent = true;
            }
            
            TaskInsertUpdate(CurrentTask);
        }

        private void btnShowHideDetails_Click(object sender, RoutedEventArgs e)
        {
            // Any positive height collapses the details row. From collapsed, it opens to 32 for a
            // compact alarm, 200 in the Normal profile, the sum of both rows' actual heights in
            // Compact (for example 0 + 300 = 300), and otherwise 32.
            if (gridRowTaskDetailsHeight.Height.Value > 0)
            {
               gridRowTaskDetailsHeight.Height = new GridLength(0);
            }
            else if (HasCurrentTask && CurrentTask.TaskType == "Alarm" && CompactAlarmDetails)
            {
                gridRowTaskDetailsHeight.Height = new GridLength(32); 
            }
            else if (GridTaskDetails.Visibility == Visibility.Visible && _currentProfile == ProfileEnum.Normal)
            {
                gridRowTaskDetailsHeight.Height = new GridLength(200); 
            }
            else if (GridTaskDetails.Visibility == Visibility.Visible && _currentProfile == ProfileEnum.Compact)
            {
                gridRowTaskDetailsHeight.Height = new GridLength(gridRowTaskDetailsHeight.ActualHeight + gridRowTasks.ActualHeight);
            }
            else
            {
                gridRowTaskDetailsHeight.Height = new GridLength(32);
            }

            // Refreshes the toggle button's image for the new height. The splitter handler below
            // does the same, because dragging also changes the height.
            SetShowHideTaskDetailsBtnImage();
        }

        private void GridSplitter_DragCompleted(object sender, System.Windows.Controls.Primitives.DragCompletedEventArgs e)
        {
            SetShowHideTaskDetailsBtnImage();
        }

        private void txtFind_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Filters are cleared on every keystroke and put back only for text of two or more
            // characters. For example, "a" shows every row and "ab" filters the grid through the
            // shared subject descriptor.
            DataGridTasks.FilterDescriptors.Clear();
            if (!string.IsNullOrWhiteSpace(txtFind.Text) && txtFind.Text.Length > 1)
            {
                _descriptorSubject.Value = txtFind.Text;
                DataGridTasks.FilterDescriptors.Add(_compositeDescriptor);
            }
        }

        private void btnCloseReminder_Click(object sender, RoutedEventArgs e)
        {
            RemindControl.Visibility = Visibility.Collapsed;
        }
        private void btnExtractReminder_Click(object sender, RoutedEventArgs e)
        {
            RemindControl.Visibility = Visibility.Collapsed;
            // Hides the inline reminder panel and shows the tasks returned by TasksToRemind in a
            // separate window.
            ShowRemindWindow(TasksToRemind());
        }

        private void btnCloseRepeatControl_Click(object sender, RoutedEventArgs e)
        {
            // For a recurring task the repeat period is kept and only its dirty flag is cleared.
            // For any other task the repeat period is dropped when the panel closes.
            if (((ITask)CurrentTask).IsRecurring)
            {
                ((ITask)CurrentTask).RepeatPeriod.ResetDirtyFlag();
            }
            else
            {
                ((ITask)CurrentTask).RepeatPeriod = null;
            }

            RepeatControl.Visibility = Visibility.Collapsed;
            RepeatTaskEditControl.Visibility = Visibility.Collapsed;
        }

        private void _alarmRepository_RefreshAlarms(object sender, AlarmTableChangedEventArgs e)
        {
            try
            {
                // Invoke runs the body synchronously on the window's dispatcher, so the grid and
                // _currentTasks are changed only on the UI thread, whichever thread raises the
                // event.
                this.Dispatcher.Invoke(() =>
                {

                    // The selected index is captured before the list changes, so SelectAnotherTask
                    // can pick a row near the old position.
                    int newIndex = DataGridTasks.Items.IndexOf(DataGridTasks.SelectedItem);

                    // An empty RecordOid means the whole list is reloaded instead of a single
                    // record.
                    if (String.IsNullOrEmpty(e.RecordOid))
                    {
                        RefreshTasks();
                        SelectAnotherTask(newIndex);
                    }
                    else
                    {
                        // Matches the reloaded record to the list by Id. A new unfinished alarm is
                        // appended, and a new finished one is ignored. An existing one is removed
                        // and put back at its old index only while under 100 percent, so an alarm
                        // at index 3 that reaches 100 disappears. A null lookup changes nothing.
                        IAbstractTask updatedAlarm = _alarmRepository.GetByRecordOid(e.TableName, e.RecordOid);
                        IAbstractTask oldAlarm = null;

                        if (updatedAlarm != null)
                        {
                            oldAlarm = _currentTasks.Where(p => p.Id == updatedAlarm.Id).FirstOrDefault<IAbstractTask>();
                            if (oldAlarm == null && updatedAlarm.DoneInPercent < 100)
                            {
                                _currentTasks.Add(updatedAlarm);
                            }
                            else if (oldAlarm != null)
                            {
                                int location = _currentTasks.IndexOf(oldAlarm);
                                _currentTasks.Remove(oldAlarm);

                                if (location >= 0 && updatedAlarm != null && updatedAlarm.DoneInPercent < 100)
                                {
                                    _currentTasks.Insert(location, updatedAlarm);
                                }
                                SelectAnotherTask(newIndex);
                            }
                            DataGridTasks.Rebind();
                        }
                    }
                });
            }
            catch (Exception ex)
            {
                // Exceptions thrown inside the dispatcher callback surface here through Invoke.
                Logger.Error("Exception at refreshing alarm(s):", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void RepeatControl_CreateRecurringTaskDefinition(object sender, EventArgs e)
        {
            ITask task = (ITask)sender;
            // Runs only when the task or its repeat period has unsaved changes.
            if (task.IsDirty || (task.RepeatPeriod != null && task.RepeatPeriod.IsDirty))
            {
                if (Logger.IsDebugEnabled) { Logger.Debug("Saving recurring task definition."); }
                // The definition is saved as recurring and 100 percent done, then removed from the
                // visible list, so only its occurrences appear there.
                task.IsRecurring = true;
                task.DoneInPercent = 100;
                TaskInsertUpdate(task);
                _currentTasks.Remove(task);

                if (Logger.IsDebugEnabled) { Logger.Debug("Create new recurring task."); }
                // The duplicate becomes the first occurrence. It is linked to the definition by
                // RecurringParentId and reset to 0 percent with an empty DoneBy.
                var task2 = task.Duplicate(task);
                task2.RecurringParentId = task.Id;
                task2.DoneInPercent = 0;
                task2.DoneBy = User.EmptyUser();
                DateTime? nextTaskDate;
                // Each branch steps back one interval from RepeatEndDate before calling
                // GetNextTaskDate. Monthly with RepeatEvery 2 and an end of June 30 passes April
                // 30. The weekly fallback steps back 7*(RepeatEvery-1)+1 days, which is 1 day for
                // every week and 8 days for every second week.
                if (task.RepeatPeriod.RepeatType == RepeatType.Monthly)
                {
                    nextTaskDate = task.RepeatPeriod.GetNextTaskDate(task.RepeatPeriod.RepeatEndDate.AddMonths(-task.RepeatPeriod.RepeatEvery));
                }
                else if (task.RepeatPeriod.RepeatType == RepeatType.Yearly)
                {
                    nextTaskDate = task.RepeatPeriod.GetNextTaskDate(task.RepeatPeriod.RepeatEndDate.AddYears(-task.RepeatPeriod.RepeatEvery));
                }
                else if (task.RepeatPeriod.RepeatType == RepeatType.Daily)
                {
                    nextTaskDate = task.RepeatPeriod.GetNextTaskDate(task.RepeatPeriod.RepeatEndDate.AddDays(-task.RepeatPeriod.RepeatEvery));
                }
                else // (e.g. weekly)
                {
                    nextTaskDate = task.RepeatPeriod.GetNextTaskDate(task.RepeatPeriod.RepeatEndDate.AddDays(-(7 * (task.RepeatPeriod.RepeatEvery - 1) + 1)));
                }
                // GetNextTaskDate must return a value here, because .Value throws on null. The
                // start is the due date minus DurationInDays, so a due date on the 10th with 3
                // days gives the 7th.
                task2.StartDate = nextTaskDate.Value.AddDays(-task.RepeatPeriod.DurationInDays);
                task2.EndDate = nextTaskDate;
                if (task2.Remind)
                {
                    if (task2.RemindTime != null)
                    {
                        // Keeps the reminder's time of day but moves it to the occurrence's due
                        // date, so 09:30 on any day becomes 09:30 on EndDate.
                        task2.RemindTime = new DateTime(task2.EndDate.Value.Year, task2.EndDate.Value.Month, task2.EndDate.Value.Day,
                                                        task2.RemindTime.Value.Hour, task2.RemindTime.Value.Minute, task2.RemindTime.Value.Second);
                    }
                }

                if (Logger.IsDebugEnabled) { Logger.Debug("Insert recurring task into current tasks."); }
                _currentTasks.Add(task2);

                if (Logger.IsDebugEnabled) { Logger.Debug("Set new recurring task as CurrentTask and save/update."); }
                // Focuses the subject box of whichever details panel the active profile uses.
                CurrentTask = task2;

                if (_currentProfile == ProfileEnum.Normal)
                {
                    TaskDetails.txtSubject.Focus();
                }
                else if (_currentProfile == ProfileEnum.Compact)
                {
                    TaskDetailsCompact.txtSubject.Focus();
                }

                // The new occurrence is saved through both repositories.
                CurrentTask.Update(_alarmRepository, _taskRepository);
                if (Logger.IsDebugEnabled) { Logger.Debug("Update task.RepeatInfo.LastCreated in recurring task definition."); }

                // Records on the definition when the occurrence was created, its due date and a
                // repetition count of 1, then saves the definition a second time.
                if (task.RepeatInfo == null)
                {
                    task.RepeatInfo = new RepeatInfo();
                }
                task.RepeatInfo.LastCreated = DateTime.Today;
                task.RepeatInfo.LastDueDate = task2.EndDate.Value;
                task.RepeatInfo.RepetitionsCount = 1;
                _taskRepository.Update(task);
            }
        }

        private void RepeatTaskEditControl_UpdateRecurringTask(object sender, EventArgs e)
        {
            ITask task = (ITask)sender;
            // Saves only when the task or its repeat period has unsaved changes.
            if (task.IsDirty || task.RepeatPeriod.IsDirty)
            {
                if (Logger.IsDebugEnabled) { Logger.Debug("Updating recurring task definition."); }
                TaskInsertUpdate(task);
            }
        }

        private void ErrorBarCriticalRepeatButton_Click(object sender, RoutedEventArgs e)
        {
            // A null DataContext means the critical bar holds no error, so there is nothing to
            // retry.
            if (ErrorBarCriticalExceptionText.DataContext == null)
            {
                return;
            }
            ErrorBar errorBar = ErrorBarCriticalExceptionText.DataContext as ErrorBar;
            ErrorBarExceptionText.DataContext = null;
            // "Initialize" is the only retry handled here. It shows the loading dialog, then runs
            // initialization again.
            if (errorBar.RetryCommand == "Initialize")
            {
                LoadDialog.ShowHandlerDialog(Library.Resources.Globalization.Strings.Message_LoadingTaskManager);
                Initialize();
            }
        }

        private void ErrorBarCriticalDetailsButton_Click(object sender, RoutedEventArgs e)
        {
            if (ErrorBarCriticalExceptionText.DataContext == null)
            {
                return;
            }
            ErrorBar errorBar = ErrorBarCriticalExceptionText.DataContext as ErrorBar;
            ErrorWindow.ShowErrorWindow(errorBar.Exception);
        }

        private void ErrorBarCloseImage_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            ErrorBarExceptionText.DataContext = null;
        }

        private void ErrorBarRepeatButton_Click(object sender, RoutedEventArgs e)
        {
            if (ErrorBarExceptionText.DataContext == null)
            {
                return;
            }
            ErrorBar errorBar = ErrorBarExceptionText.DataContext as ErrorBar;
            // Clears the bar before retrying. The retry action is chosen by matching the stored
            // command string.
            ErrorBarExceptionText.DataContext = null;
            if (errorBar.RetryCommand == "RefreshTasks")
            {
                RefreshTasks(false);
            }
            else if (errorBar.RetryCommand == "ReminderCheck")
            {
                ReminderCheck();
            }
            else if (errorBar.RetryCommand == "ShowTaskInApplication")
            {
                // The stored Parameter is passed back as the original command arguments.
                ShowTaskInApplication_Executed(this, errorBar.Parameter as ExecutedRoutedEventArgs);
            }
            else if (errorBar.RetryCommand == "MessageInvalidAlarms")
            {
                // No is the default answer. Answering No turns off future invalid-alarm notices
                // and saves that setting, and the invalid alarms info opens for either answer.
                if (MessageBox.Show(Library.Resources.Globalization.Strings.Info_NotAllAlarmsProcessed, Library.Resources.Globalization.Strings.ApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) == MessageBoxResult.No)
                {
                    Properties.Settings.Default.NotifyInvalidAlarms = false;
                    Properties.Settings.Default.Save();
                }
                InvalidAlarmsInfo_Executed(sender, null);
            }
        }

        private void ErrorBarDetailsButton_Click(object sender, RoutedEventArgs e)
        {
            if (ErrorBarExceptionText.DataContext == null)
            {
                return;
            }
            ErrorBar errorBar = ErrorBarExceptionText.DataContext as ErrorBar;
            // "ShowInvalidAlarms" opens the info and leaves the bar showing. Otherwise the
            // exception window is shown, and the bar is cleared only for the RefreshTasks and
            // ReminderCheck retries.
            if (errorBar.DetailsCommand == "ShowInvalidAlarms")
            {
                InvalidAlarmsInfo_Executed(sender, null);
                return;
            }
            else
            {
                ErrorWindow.ShowErrorWindow(errorBar.Exception);
                if (errorBar.RetryCommand == "RefreshTasks" || errorBar.RetryCommand == "ReminderCheck")
                {
                    ErrorBarExceptionText.DataContext = null;
                }
                return;
            }
        }

        #endregion //Eventhandler

        #region Helpers

        private void InitializeNotifyIcon()
        {
            // The tray icon is looked up from the resources on first use and reused after that.
            // FindResource throws if the key is missing.
            if (_notifyIcon == null)
            {
                _notifyIcon = (TaskbarIcon)FindResource("MainNotifyIcon");
            }
        }

        #endregion // Helpers Initializations


        #region EventHandler
        private void tbMenuAbout_Click(object sender, RoutedEventArgs e)
        {
            AboutWindow aboutWin = new AboutWindow();
            aboutWin.Show();
        }

        private void tbMenuShow_Click(object sender, RoutedEventArgs e)
        {
            RestoreApplication();
        }

        private void tbMenuExit_Click(object sender, RoutedEventArgs e)
        {
            // After Shutdown, subscribers to CloseRequested handle the close. With none, the
            // dispatcher of the calling UI thread is shut down.
            Shutdown();
            if (CloseRequested != null)
            {
                CloseRequested(this, EventArgs.Empty);
            }
            else
            {
                System.Windows.Threading.Dispatcher.CurrentDispatcher.InvokeShutdown();

            }
        }
        #endregion  // EventHandler

        private void OnApplicationCommands_Close(object sender, ExecutedRoutedEventArgs e)
        {
            // The Close command goes through the same closing logic as the window's Closing event,
            // with a new CancelEventArgs whose Cancel result is not read here.
            TaskManagerWindow_Closing(sender, new CancelEventArgs());
        }
    }
}
