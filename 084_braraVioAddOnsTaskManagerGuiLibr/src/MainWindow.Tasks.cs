/*
 * Keeps the task manager window's task list, selection and detail panes in step with the task,
 * alarm and user repositories. Tasks are created here from a template picked in a dialog, from a
 * named template, or from arguments supplied by callers; they are saved through TaskInsertUpdate.
 * Refreshing reloads tasks and alarms through the shared _filter, rebuilds _currentTasks and
 * restores the selected row. Before a refresh or a window close, CheckDirtyAskToSave offers to
 * save, discard or cancel pending edits on the selected task. ReminderCheck marks reminders that
 * became due since the last check and shows them in a window or an inline control.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Ribbon;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Xml.Serialization;
using Telerik.Windows.Controls;
using Telerik.Windows.Data;
using log4net;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Model.Specifications;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : RibbonWindow
    {
        public void CreateNewTaskFromTemplate(RecordLink link)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called CreateNewTaskFromTemplate. Paramter: RecordLink {0}", link);
            }

            try
            {
                // The dialog is modal, so everything below runs only after it closes; a non-null
                // CurrentTask on the dialog means the user chose a template and confirmed.
                var newTaskFromTemplateDialog = new NewTaskFromTemplate();

                // When the window is hosted without a parent WPF window, the dialog cannot be
                // owned and is centred on the screen instead.
                if (Window.GetWindow(this) != null)
                {
                    newTaskFromTemplateDialog.Owner = Window.GetWindow(this);
                }
                else
                {
                    newTaskFromTemplateDialog.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                }

                var templates = _taskTemplateRepository.GetTaskTemplates();
                newTaskFromTemplateDialog.Initialize(templates);

                newTaskFromTemplateDialog.ShowDialog();
                if (newTaskFromTemplateDialog.CurrentTask != null)
                {
                    var newTask = newTaskFromTemplateDialog.CurrentTask;
                    newTask.CreatedBy = _userRepository.GetCurrentUser();
                    // Only a template that names no responsible member falls back to the current
                    // user; a named one keeps its own responsible.
                    if(string.IsNullOrEmpty(newTask.ResponsibleMemberName))
                    {
                        newTask.Responsible = _userRepository.GetCurrentUser();
                    }
                    // A null link leaves whatever linked record the dialog's task already carries.
                    if (link != null)
                    {
                        newTask.LinkedRecord = link;
                    }

                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Add new task to current tasks.");
                    }

                    // A collapsed details row in the Standard profile is opened to 200 pixels so
                    // the new task is visible, and the toggle button image is updated to match.
                    if (gridRowTaskDetailsHeight.Height.Value == 0 && _currentProfile == ProfileEnum.Standard)
                    {
                        gridRowTaskDetailsHeight.Height = new GridLength(200);
                        SetShowHideTaskDetailsBtnImage();
                    }

                    // The task must be in _currentTasks before it is assigned to CurrentTask,
                    // because the setter throws for any task not in that list.
                    _currentTasks.Add(newTask);
                    CurrentTask = newTask;
                    // Both the standard and compact detail panes get their task type combo locked,
                    // whichever profile is active.
                    TaskDetails.cmbTaskType.IsEnabled = false;
                    this.TaskDetailsCompact.cmbTaskType.IsEnabled = false;
                    // The dialog-created task is stored right away; the named-template overload
                    // below only selects the new task and leaves saving to the user.
                    TaskInsertUpdate(newTask);
                }
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at CreateNewTaskFromTemplate:", exception);
                throw;
            }
        }

        public void CreateNewTaskFromTemplate(RecordLink link, string templateName)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called CreateNewTaskFromTemplate. Paramter: templateName {0}", templateName);
            }

            try
            {
                var templates = _taskTemplateRepository.GetTaskTemplates();
                // Template names are matched exactly with ==, so case or spacing differences count
                // as not found and end in the ArgumentException below.
                var task = templates.FirstOrDefault(p => p.Name == templateName);
                if (task == null)
                {
                    Logger.ErrorFormat("task template '{0}' not found", templateName);
                    throw new ArgumentException("task template", "task template '" + templateName + "' not found");
                }

                // A template name wrapped in angle brackets, such as "<Call back>", is treated as
                // a placeholder: the name is cleared on the template object before the task is
                // built from it.
                if (task.Name.Substring(0, 1) == "<" && task.Name.Substring(task.Name.Length - 1) == ">")
                {
                    task.Name = null;
                }

                // This sets Responsible on the template object itself, ahead of building the task
                // from it.
                if (string.IsNullOrEmpty(task.ResponsibleMemberName))
                {
                    task.Responsible = _userRepository.GetCurrentUser();
                }

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Add new task to current tasks.");
                }

                if (gridRowTaskDetailsHeight.Height.Value == 0 && _currentProfile == ProfileEnum.Standard)
                {
                    gridRowTaskDetailsHeight.Height = new GridLength(200);
                    SetShowHideTaskDetailsBtnImage();
                }

                // The Task constructor builds the new task from the template and the link, which
                // may be null; CreatedBy is always the current user.
                var newTask = new Task(task, link) { CreatedBy = _userRepository.GetCurrentUser() };
                _currentTasks.Add(newTask);
                CurrentTask = newTask;
                // Only the pane of the active profile gets its type combo locked and the subject
                // box focused, so the user can type the subject at once.
                if (_currentProfile == ProfileEnum.Standard)
                {
                    TaskDetails.cmbTaskType.IsEnabled = false;
                    TaskDetails.txtSubject.Focus();
                }
                else if (_currentProfile == ProfileEnum.Compact)
                {
                    TaskDetailsCompact.cmbTaskType.IsEnabled = false;
                    TaskDetailsCompact.txtSubject.Focus();
                }
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at CreateNewTaskFromTemplate:", exception);
                throw;
            }
        }

        public void SelectFirstTask()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called SelectFirstTask()");
            }

            // Items reflects the grid's current sorting and filtering, so the first row is not
            // necessarily the first element of _currentTasks.
            if (DataGridTasks.Items.Count > 0)
            {
                CurrentTask = (IAbstractTask) DataGridTasks.Items[0];
            }

            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Leaved SelectFirstTask()");
            }
        }

        public ObservableCollection<IAbstractTask> CurrentTasks()
        {
            // The live collection is handed out only while the filter shows the current user's
            // tasks; any other filter yields null, so callers must check for it.
            if (_filter.ShowForResponsibleUser == _userRepository.GetCurrentUser())
            {
                return _currentTasks;
            }
            return null;
        }

        public IRecordLinkService RecordLinkService
        {
            get { return _recordLinkService; }
        }

        public String CreateAndSaveTask(CreateAndSaveTaskArgs args)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called CreateFillSaveTask(args)");
            }

            // A null argument set is not an error; the method logs and returns null, the same
            // result a failure gives.
            if (args == null)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.DebugFormat("Terminated CreateFillSaveTask(args): args == null");
                }

                return null;
            }

            try
            {
                var currentUser = _userRepository.GetCurrentUser();
                // The current user is passed for both constructor parameters, which stand for
                // creator and responsible; the block below may replace the responsible.
                var task = new Task(currentUser, currentUser) { Subject = args.Subject };

                // A responsible user wins over a responsible group; the group is used only when no
                // user is given. Both are looked up again by name in the user repository.
                if (args.ResponsibleUser != null)
                {
                    task.Responsible = _userRepository.GetUserByName(args.ResponsibleUser.Name);
                }
                else if (args.ResponsibleGroup != null)
                {
                    task.ResponsibleGroup = _userRepository.GetGroupByName(args.ResponsibleGroup.Name);
                }

                // With LinkToRecord set, a table and a non-empty id link to that exact record; if
                // either is missing, the parameterless Create is used instead.
                if (args.LinkToRecord)
                {
                    if (args.Table != null && !String.IsNullOrEmpty(args.Id))
                    {
                        task.LinkedRecord = _recordLinkService.Create(args.Table.Name, args.Id);
                    }
                    else
                    {
                        task.LinkedRecord = _recordLinkService.Create();
                    }
                }

                // The task is stored but not added to _currentTasks, so it is not selected in the
                // grid here.
                TaskInsertUpdate(task);

                // Callers get a success message built from the subject, or null on any failure;
                // exceptions are logged and shown in the error window, never rethrown.
                return "Task '" + task.Subject + "' created successfully.";
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at CreateFillSaveTask:", exception);
                ErrorWindow.ShowErrorWindow(exception);
                return null;
            }
        }

        public String CreateOneNoteTask(CreateAndSaveTaskArgs args)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Called CreateOneNoteTask(args)");
            }

            if (args == null)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.DebugFormat("Terminated CreateOneNoteTask(args): args == null");
                }

                return null;
            }

            try
            {
                var currentUser = _userRepository.GetCurrentUser();
                // Unlike CreateAndSaveTask, the task type comes from the arguments, and
                // responsible user and group are given as names rather than objects.
                var task = new Task(currentUser, currentUser) { TaskType = args.TaskType, Subject = args.Subject };

                // An empty or null user name falls through to the group name; if both are empty
                // the current user stays responsible.
                if (!String.IsNullOrEmpty(args.ResponsibleUserName))
                {
                    task.Responsible = _userRepository.GetUserByName(args.ResponsibleUserName);
                }
                else if (!String.IsNullOrEmpty(args.ResponsibleGroupName))
                {
                    task.ResponsibleGroup = _userRepository.GetGroupByName(args.ResponsibleGroupName);
                }


                // The link is always a OneNote link built from the id, subject and link
                // description, whatever LinkToRecord says.
                task.LinkedRecord = OneNoteTasks.CreateOneNoteLink(args.Id, args.Subject, OneNoteTableIdentifier, args.LinkDescription);

                TaskInsertUpdate(task);

                return "Task '" + task.Subject + "' created successfully.";
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at CreateFillSaveTask:", exception);
                ErrorWindow.ShowErrorWindow(exception);
                return null;
            }
        }

        public void Shutdown()
        {
            // Close raises the Closing handler, which may ask to save the selected task before the
            // window is hidden.
            this.Close();
            _notifyIcon.Dispose();
            // Alarm handlers are removed only when both the data connection and the alarm
            // repository exist, so a window that never loaded its data can still shut down.
            if (_data != null && _alarmRepository != null)
            {
                _alarmRepository.RemoveHandlers();
            }
        }

        private bool HasCurrentTask
        {
            get { return CurrentTask != null; }
        }

        private IAbstractTask CurrentTask
        {
            get
            {
                // Null is returned both when the grid is not built yet and when nothing is
                // selected; a selected item that is not an IAbstractTask also yields null through
                // the as cast.
                return DataGridTasks == null
                           ? null
                           : DataGridTasks.SelectedItem == null
                                 ? (IAbstractTask) null
                                 : DataGridTasks.SelectedItem as IAbstractTask;
            }
            set
            {
                // The setter has two preconditions: the value must be non-null and must already be
                // in _currentTasks; assigning selects the row and scrolls it into view.
                if (value == null)
                {
                    throw new ArgumentNullException("value", "value is null.");
                }

                if (!_currentTasks.Contains(value))
                {
                    throw new ApplicationException(string.Format("The task {0} is not contained in _currentTasks list.", value));
                }

                DataGridTasks.SelectedItem = value;
                DataGridTasks.ScrollIntoView(value);
            }
        }

        private IList<Category> CategoryFilterList
        {
            get { return _categoryFilterList; }
            set
            {
                // The filter control's ItemsSource is only reassigned when a different list
                // reference arrives, so setting the same list again does not rebind the control.
                if (_categoryFilterList != value)
                {
                    _categoryFilterList = value;
                    categoryFilter.ItemsSource = value;
                }
            }
        }

        private void TaskManagerWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The callback is run only when the user picks Cancel in the save prompt.
            CheckDirtyAskToSave(() => { e.Cancel = true; });
            // The callback from CheckDirtyAskToSave also sets Cancel, but this line cancels every
            // close anyway, Shutdown's included, so the window is only hidden and stays alive for
            // the tray icon; the application's own shutdown is the path that really ends it.
            e.Cancel = true;
            Visibility = Visibility.Hidden;

            // Profile and settings are saved on every close, including closes the user cancelled,
            // because the window is hidden either way.
            SaveProfile();
            SaveSettingsInPrivateUserProperty();
            // An open reminder window is closed together with the main window so it does not stay
            // on screen alone.
            if (_remindWindow != null && _remindWindow.IsLoaded)
            {
                _remindWindow.Close();
            }
        }

        private void CheckDirtyAskToSave(Action cancelAction)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Called CheckDirtyAskToSave. Parameters Action: {0}");
            }

            try
            {
                // With no selected task, or a selected task without pending edits, there is
                // nothing to ask and the caller's action continues unchanged.
                if (!HasCurrentTask)
                {
                    return;
                }

                if (!CurrentTask.IsDirty)
                {
                    return;
                }

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Task is dirty. Ask to save before close application.");
                }

                // Strings.MsgBox_AskSave is formatted with the task subject; closing the box with
                // its title bar button counts as Cancel in a YesNoCancel message box.
                var result = MessageBox.Show(string.Format(Strings.MsgBox_AskSave, CurrentTask.Subject),
                                         Strings.ApplicationTitle, MessageBoxButton.YesNoCancel,
                                         MessageBoxImage.Question);

                switch (result)
                {
                    case MessageBoxResult.Yes:
                        if (Logger.IsDebugEnabled)
                        {
                            Logger.Debug("Save task before close application selected.");
                        }

                        // Yes saves the selected task before the caller proceeds.
                        TaskInsertUpdate(CurrentTask);
                        break;

                    case MessageBoxResult.Cancel:
                        if (Logger.IsDebugEnabled)
                        {
                            Logger.Debug("Cancel close application selected. Task is dirty.");
                        }

                        // Cancel is reported only through the callback; callers decide what
                        // cancelling means, such as setting e.Cancel or a local flag.
                        cancelAction.Invoke();
                        break;

                    case MessageBoxResult.No:
                        if (Logger.IsDebugEnabled)
                        {
                            Logger.Debug("No save task before close application selected.");
                        }

                        // No discards the edits, but only while a data connection exists; without
                        // one the dirty task stays as it is.
                        if (_data != null)
                        {
                            // A task that was never stored is simply dropped from the list; a
                            // stored one is reloaded from the repositories so the edits are
                            // replaced by saved values.
                            if (CurrentTask.IsNew)
                            {
                                _currentTasks.Remove(CurrentTask);
                                SelectLastSelectedTask(Guid.Empty);
                            }
                            else
                            {
                                var newTask = RefreshTask(CurrentTask);
                                // If the reload returns null, for example because the task no
                                // longer matches the filter, Guid.Empty is passed so another row
                                // is chosen.
                                SelectLastSelectedTask(newTask != null ? newTask.Id : Guid.Empty);
                            }
                        }

                        break;
                }
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at CheckDirtyAskToSave:", exception);
                throw;
            }
        }

        private bool IsTopMost { get; set; }

        private bool CompactAlarmDetails
        {
            // The value is kept in the application's user settings, so the setter both stores it
            // and updates the toggle button.
            get { return Properties.Settings.Default.CompactAlarmDetails; }
            set
            {
                Properties.Settings.Default.CompactAlarmDetails = value;
                // The image and tooltip describe the action the button will take next, so the
                // compact state shows the expand arrow and tooltip.
                if (value)
                {
                    imgAlarmDetails.Source = new BitmapImage(new Uri(@"Resources\MoveUp1.png", UriKind.Relative));
                    btnAlarmDetails.ToolTip = Strings.ToolTip_TaskDetails;
                }
                else
                {
                    imgAlarmDetails.Source = new BitmapImage(new Uri(@"Resources\MoveDown1.png", UriKind.Relative));
                    btnAlarmDetails.ToolTip = Strings.ToolTip_CompactAlarmDetails;
                }
            }
        }

        private void RefreshTasks()
        {
            bool cancel = false;
            // The callback runs synchronously inside CheckDirtyAskToSave, so the flag is already
            // set when it is tested below.
            CheckDirtyAskToSave(() => { cancel = true; });
            if (cancel)
            {
                return;
            }

            // The reload is queued back onto the UI dispatcher from a pool thread, with
            // removeFromList true so no old task survives; the continuation then sets the cursor
            // back to the arrow.
            System.Threading.Tasks.Task.Factory.StartNew(() => Dispatcher.BeginInvoke((Action)(() => RefreshTasks(true)))).ContinueWith(x => this.Dispatcher.Invoke(new Action(() => this.Cursor = Cursors.Arrow)));
        }

        private void RefreshTasks(bool removeFromList)
        {
            if (Logger.IsDebugEnabled) { Logger.Debug("entry RefreshTasks"); }

            try
            {
                // The selected row's position is kept so a nearby row can be reselected after the
                // list is rebuilt; with no selection it is -1.
                var rowIndex = DataGridTasks.Items.IndexOf(DataGridTasks.SelectedItem);

                var oldCurrentTasks = _currentTasks;
                // The specification is only used in the log message; loading goes through _filter
                // itself.
                var specification = _filter.GetSpecification();


                var now = DateTime.Now.ToLongTimeString();
                if (Logger.IsInfoEnabled)
                {
                    Logger.InfoFormat("Refresh task list, load by Specification: {0}", specification);
                }
                var tasks = _taskRepository.GetTasks(_filter);
                var alarms = new ObservableCollection<IAbstractTask>(_alarmRepository.GetAlarms(_filter));

                var tasksAlarms = new ObservableCollection<IAbstractTask>(tasks);
                // Alarms come first, followed by tasks, so alarms appear at the top in the
                // unsorted order.
                var currentTasks = new ObservableCollection<IAbstractTask>(alarms.Concat(tasksAlarms));

                stiLastRefresh.Content = now;


                // When the reloaded list has the same length and the same items in the same order,
                // the grid is left untouched and only a refresh error bar is cleared.
                if (_currentTasks != null && _currentTasks.Count == currentTasks.Count)
                {
                    if (_currentTasks.SequenceEqual(currentTasks))
                    {
                        if (ErrorBarExceptionText.DataContext != null && ((ErrorBar) ErrorBarExceptionText.DataContext).RetryCommand == "RefreshTasks")
                        {
                            ErrorBarExceptionText.DataContext = null;
                        }

                        return;
                    }
                }


                _currentTasks = currentTasks;
                // With removeFromList false, every old task whose Id is missing from the reloaded
                // list is appended again, so tasks that no longer match the filter or were never
                // stored stay visible.
                if (!removeFromList)
                {
                    foreach (var currentTask in oldCurrentTasks)
                    {
                        var found = _currentTasks.Where(p => p.Id == currentTask.Id).FirstOrDefault();
                        if (found == null)
                        {
                            _currentTasks.Add(currentTask);
                        }
                    }
                }

                // Rebinding before UpdateDataContext lets the grid show the new collection before
                // the selection is restored.
                DataGridTasks.Rebind();
                UpdateDataContext();

                SelectAnotherTask(rowIndex);

                if (ErrorBarExceptionText.DataContext != null && ((ErrorBar) ErrorBarExceptionText.DataContext).RetryCommand == "RefreshTasks")
                {
                    ErrorBarExceptionText.DataContext = null;
                }
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at RefreshTasks:", exception);
                // A failed refresh is not rethrown; the error bar shows it and carries
                // "RefreshTasks" as its retry command, which the success paths above use to clear
                // it.
                var errorBar = new ErrorBar(exception, Strings.Label_RefreshTasks, "RefreshTasks");
                ErrorBarExceptionText.DataContext = errorBar;
            }

            if (Logger.IsDebugEnabled) { Logger.Debug("Leave RefreshTasks."); }
        }

        private void ReminderCheck()
        {
            try
            {
                var newTasks = TasksToRemind();

                var newRemidner = false;
                foreach (var task in newTasks)
                {
                    // Only reminders whose time is later than the previous check are marked new;
                    // for example, with the last check at 10:00, a task reminding at 10:03 is new
                    // and one at 09:55 is not.
                    if (task.RemindTime > _reminderLastCheck)
                    {
                        task.IsNewInList = true;
                        newRemidner = true;
                    }
                    else
                    {
                        task.IsNewInList = false;
                    }
                }
                // The check time is taken after the loop, so a reminder falling between the
                // comparison and this line is judged against the new time next round.
                _reminderLastCheck = DateTime.Now;

                if (newRemidner)
                {
                    // The separate window is used when configured, when the main window is hidden,
                    // or in the Compact profile; otherwise the reminders appear in the inline
                    // control.
                    if (_reminderLocation == WindowLocationEnum.Window || this.Visibility == Visibility.Hidden || _currentProfile == ProfileEnum.Compact)
                    {
                        ShowRemindWindow(newTasks);
                    }
                    else
                    {
                        ShowRemindControl(newTasks);
                    }
                }
                // The last check time is stored as a private user property after every successful
                // check, even when nothing new was found.
                _userPropertyRepository.SetPrivateUserProperty(ReminderLastCheckPropertyName, _reminderLastCheck);

                if (ErrorBarExceptionText.DataContext != null && ((ErrorBar) ErrorBarExceptionText.DataContext).RetryCommand == "ReminderCheck")
                {
                    ErrorBarExceptionText.DataContext = null;
                }
            }
            catch (Exception exception)
            {
                Logger.Error("Exception at ReminderCheck: ", exception);
                var errorBar = new ErrorBar(exception, Strings.Label_CheckReminder, "ReminderCheck");
                ErrorBarExceptionText.DataContext = errorBar;
            }
        }

        /// <summary>
        ///   After refresh from database not selected a new selected row. Select now a new row, from DataGridTasks
        /// </summary>
        /// <param name = "selectedRow">SelectedRowIndex before comes from database</param>
        private void SelectAnotherTask(int selectedRow)
        {
            // The old index is clamped to the last row; for example, index 7 with 5 rows left
            // becomes 4. An empty grid gives -1 and nothing is selected.
            if (selectedRow >= DataGridTasks.Items.Count)
            {
                selectedRow = DataGridTasks.Items.Count - 1;
            }
            if (selectedRow > -1)
            {
                DataGridTasks.SelectedItem = DataGridTasks.Items[selectedRow];
                // Scrolling is asynchronous; the callback marks the realised row as selected once
                // it exists.
                DataGridTasks.ScrollIntoViewAsync(DataGridTasks.SelectedItem, f => (f as GridViewRow).IsSelected = true);
            }
        }

        private void UpdateDataContext()
        {
            if (Logger.IsDebugEnabled) { Logger.Debug("entry UpdateDataContext"); }

            var currentTaskIndex = 0;
            IAbstractTask newTask = null;
            if (CurrentTask != null)
            {
                newTask = CurrentTask;
                // The index is taken from the list bound to the grid before the window's
                // DataContext is replaced, so it refers to the old collection.
                currentTaskIndex = ((IList<IAbstractTask>)DataGridTasks.DataContext).IndexOf(CurrentTask);
            }

            this.DataContext = _currentTasks;

            if (newTask != null)
            {
                // The same task is looked up by Id because the new collection holds fresh
                // instances, so the old reference is usually not found directly.
                newTask = _currentTasks.Where(p => p.Id == newTask.Id).FirstOrDefault();
            }

            if (newTask == null && _currentTasks.Count > 0)
            {
                // If the task is gone, the old index is clamped into range; for example, index 6
                // with 4 tasks becomes 3.
                if (currentTaskIndex >= _currentTasks.Count)
                {
                    currentTaskIndex = _currentTasks.Count - 1;
                }

                newTask = ((IList<IAbstractTask>)DataGridTasks.DataContext)[currentTaskIndex];
            }

            if (newTask != null)
            {
                CurrentTask = newTask;
            }
            else
            {
                // With an empty list nothing can be selected, so all three detail panes are
                // unbound.
                TaskDetails.DataContext = null;
                TaskDetailsCompact.DataContext = null;
                AlarmDetails.DataContext = null;
            }

            if (Logger.IsDebugEnabled) { Logger.Debug("Leave UpdateDataContext."); }
        }

        private IAbstractTask RefreshTask(IAbstractTask oldTask)
        {
            return RefreshTask(oldTask, null);
        }

        private IAbstractTask RefreshTask(IAbstractTask oldTask, Filter filter)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry RefreshTask. Parameter: oldTask {0}", oldTask);
            }

            if (filter == null)
            {
                // A null filter means the window's current _filter decides whether the reloaded
                // task is still shown.
                filter = _filter;
            }

            // Refresh reloads the task from the alarm or task repository and returns a new
            // instance, or null when it no longer exists or no longer matches the filter.
            var currentTask = oldTask.Refresh(_alarmRepository, _taskRepository, filter);

            var index = _currentTasks.IndexOf(oldTask);
            // The old instance is always removed, so when Refresh returns null the task disappears
            // from the list.
            _currentTasks.Remove(oldTask);
            if (index >= 0 && currentTask != null)
            {
                // index can be -1 if filter does not match anymore this task ...
                _currentTasks.Insert(index, currentTask);
            }

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave RefreshTask.");
            }

            return currentTask;
        }

        private IAbstractTask RefreshTask(Guid taskId, Filter filter)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.DebugFormat("Entry RefreshTask. Parameter: taskId {0}", taskId);
            }

            // Tasks are found by Id; an Id not in the list makes the method return null without
            // touching the repositories.
            var oldtask = _currentTasks.Where(p => p.Id == taskId).FirstOrDefault();
            if (oldtask == null)
            {
                return null;
            }

            // The selected task's Id and row are saved first, because replacing the old instance
            // in the list can clear or change the grid selection.
            var currentTaskId = Guid.Empty;
            var rowIndex = -1;
            if (CurrentTask != null)
            {
                currentTaskId = CurrentTask.Id;
                rowIndex = DataGridTasks.Items.IndexOf(DataGridTasks.SelectedItem);
            }
            var newTask = RefreshTask(oldtask, filter);
            if (currentTaskId != Guid.Empty)
            {
                if (CurrentTask == null || CurrentTask.Id != currentTaskId)
                {
                    // If the selected task was removed because it no longer matches the filter,
                    // another row is selected instead.
                    var selectedTask = _currentTasks.Where(p => p.Id == currentTaskId).FirstOrDefault();
                    if (selectedTask != null)
                    {
                        CurrentTask = selectedTask;
                    }
                    else
                    {
                        SelectAnotherTask(rowIndex);
                    }
                }
            }

            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Leave RefreshTask.");
            }

            // The fresh instance is returned, or null when the task no longer matches the filter.
            return newTask;
        }
    }
}
