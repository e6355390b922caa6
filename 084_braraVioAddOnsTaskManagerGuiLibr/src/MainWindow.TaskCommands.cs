/*
 * Restores the saved view profile of the main ribbon window and handles its routed task commands.
 * LoadProfile applies the window geometry, the grid columns, the task-details panels and the Quick
 * Access Toolbar for the Normal or Compact profile. When the DefaultSettings flag is set, it first
 * copies settings from the user's private property on the server into the local settings. Toolbar
 * buttons are kept as XAML that records each button's look and the name of its command, and are
 * rebuilt by matching that name against the static commands on DataCommands. Most commands pair a
 * CanExecute handler, which checks the current task and its permissions, with an Executed handler
 * that works on CurrentTask, the task repository and the in-memory _currentTasks list, and shows
 * failures in an error window or error bar.
 */
using Microsoft.CSharp.RuntimeBinder;
using log4net;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Repository;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Controls.Ribbon;
using System.Windows.Input;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Markup;
using Telerik.Windows.Controls;
using System.Runtime.ExceptionServices;
using System.Reflection;
using System.Windows.Threading;
using Microsoft.Win32;
using System.Collections;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    using System;
    using System.ComponentModel;
    using System.Timers;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Controls;
    using System.Windows.Controls.Ribbon;
    using System.Linq;
    using System.Collections.Generic;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Windows.Markup;
    using System.Reflection;
    using System.Runtime.ExceptionServices;
    using System.Windows.Threading;
    using Microsoft.Win32;
    using System.Collections;
    using System.Diagnostics;

    using Hardcodet.Wpf.TaskbarNotification;
    using log4net;

    using Telerik.Windows.Controls;
    using Telerik.Windows.Persistence;
    using Telerik.Windows.PersistenceFramework;

    using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
    using braraVio.AddOns.TaskManager.Model;
    using braraVio.Interop.DbServer;
    using braraVio.Interop.Data;
    using braraVio.AddOns.TaskManager.Repository;

    public partial class MainWindow : RibbonWindow
    {
        #region Methods

        /// <summary>
        /// Applies one view profile and then stores it as the current profile. The private-property
        /// settings must be copied before the switch, because every branch reads geometry, toolbar
        /// and ribbon values from Properties.Settings.Default.
        /// </summary>
        private void LoadProfile(ProfileEnum profile)
        {
            // DefaultSettings is cleared and saved at the end of this method. So the server-side
            // copy is pulled only once; later loads use the local settings.
            if (Properties.Settings.Default.DefaultSettings)
            {
                LoadSettingsFromPrivateUserProperty();
            }

            // GeometryFromString takes the window by ref, and `this` cannot be passed by ref, so a
            // local variable holds it.
            Window window = this;

            switch (profile)
            {
                case ProfileEnum.Normal:

                    WindowGeometry.GeometryFromString(Properties.Settings.Default.NormalWindowGeometry, ref window);

                    // Queued on the dispatcher instead of run now.
                    // LoadSettingsFromPrivateUserProperty may already have queued a grid-layout
                    // import at the same priority. Operations at one priority run in the order
                    // they were queued, so that import is saved to storage before this call reads
                    // it back.
                    Dispatcher.BeginInvoke(new Action(() => { _dataGridTasksSettings.LoadFromStorage(); }));

                    // The Normal profile restores the saved height of the details row and shows
                    // the full details panel. The Compact branch sets the height to zero and shows
                    // the compact panel instead.
                    gridRowTaskDetailsHeight.Height = Properties.Settings.Default.TaskDetailsHeight;
                    TaskDetails.Visibility = Visibility.Visible;
                    TaskDetailsCompact.Visibility = Visibility.Collapsed;

                    RestoreQuickAccessToolbarButtons(Properties.Settings.Default.RibbonQuickAccessToolBar);
                    Ribbon.IsMinimized = Properties.Settings.Default.RibbonIsMinimized;
                    Ribbon.ShowQuickAccessToolBarOnTop = Properties.Settings.Default.ShowRibbonQuickAccessToolBarOnTop;

                    break;

                case ProfileEnum.Compact:

                    WindowGeometry.GeometryFromString(Properties.Settings.Default.CompactWindowGeometry, ref window);

                    // Compact view keeps only five columns, chosen by UniqueName. Example: a
                    // column named "Category" is hidden and "Subject" is left as it is. Columns on
                    // the keep list are not made visible here, so one that was already hidden
                    // stays hidden.
                    foreach (Telerik.Windows.Controls.GridViewColumn column in DataGridTasks.Columns)
                    {
                        if (column.UniqueName != "Complete" && column.UniqueName != "Importance" && column.UniqueName != "EndDate"
                            && column.UniqueName != "Subject" && column.UniqueName != "Link")
                        {
                            column.IsVisible = false;
                        }
                    }
                    gridRowTaskDetailsHeight.Height = new GridLength(0);
                    SetShowHideTaskDetailsBtnImage();
                    TaskDetails.Visibility = Visibility.Collapsed;
                    TaskDetailsCompact.Visibility = Visibility.Visible;

                    RestoreQuickAccessToolbarButtons(Properties.Settings.Default.RibbonQuickAccessToolBarCompactView);
                    Ribbon.IsMinimized = Properties.Settings.Default.RibbonIsMinimizedCompactView;
                    Ribbon.ShowQuickAccessToolBarOnTop = Properties.Settings.Default.ShowRibbonQuickAccessToolBarOnTopCompactView;

                    break;
            }

            // Runs after both branches, so the show/hide details button image matches the row
            // height that was just set.
            SetShowHideTaskDetailsBtnImage();

            // The profile name is saved as the enum's string. DefaultSettings is set to false in
            // the same Save call, so the next start uses these local values.
            _currentProfile = profile;
            Properties.Settings.Default.Profile = _currentProfile.ToString();
            Properties.Settings.Default.DefaultSettings = false;
            Properties.Settings.Default.Save();

            // Set last, so the flag turns true only after every setting above has been applied
            // without an exception.
            _profileLoaded = true;
        }

        /// <summary>
        /// Copies the user's settings from the server-side private property "OSTM_Settings" into
        /// the local settings. A null or empty value leaves the local settings unchanged.
        /// </summary>
        private void LoadSettingsFromPrivateUserProperty()
        {
            object setting = _userPropertyRepository.GetPrivateUserProperty("OSTM_Settings");
            if (setting == null)
            {
                return;
            }

            // The value is cast to string. A non-null value of another type would throw an
            // InvalidCastException here instead of returning.
            if (String.IsNullOrEmpty((string) setting))
            {
                return;
            }

            UserSettings settings = new UserSettings();
            // The value is an XML document of UserSettings, read through XmlSerializer. XML that
            // does not match UserSettings makes Deserialize throw, and that exception reaches the
            // caller.
            settings = SerializeFromString<UserSettings>((string) setting);

            // Each field is copied one by one into the local settings. A field added to
            // UserSettings is only restored if a line is added here.
            Properties.Settings.Default.ShowUserTasks = settings.ShowUserTasks;
            Properties.Settings.Default.SelectedTask = settings.SelectedTask;

            Properties.Settings.Default.RemindWindowGeometry = settings.RemindWindowGeometry;
            Properties.Settings.Default.TaskDetailsHeight = settings.TaskDetailsHeight;
            Properties.Settings.Default.CompactAlarmDetails = settings.CompactAlarmDetails;
            Properties.Settings.Default.NormalWindowGeometry = settings.NormalWindowGeometry;
            Properties.Settings.Default.CompactWindowGeometry = settings.CompactWindowGeometry;
            Properties.Settings.Default.Profile = settings.Profile;
            Properties.Settings.Default.RibbonIsMinimized = settings.RibbonIsMinimized;
            Properties.Settings.Default.RibbonQuickAccessToolBar = settings.RibbonQuickAccessToolBar;
            Properties.Settings.Default.ShowRibbonQuickAccessToolBarOnTop = settings.ShowRibbonQuickAccessToolBarOnTop;
            Properties.Settings.Default.RibbonIsMinimizedCompactView = settings.RibbonIsMinimizedCompactView;
            Properties.Settings.Default.RibbonQuickAccessToolBarCompactView = settings.RibbonQuickAccessToolBarCompactView;
            Properties.Settings.Default.ShowRibbonQuickAccessToolBarOnTopCompactView = settings.ShowRibbonQuickAccessToolBarOnTopCompactView;
            Properties.Settings.Default.NotifyInvalidAlarms = settings.NotifyInvalidAlarms;

            // The stored grid layout, IsoDataGridTasks, is imported later on the dispatcher. By
            // then this method has returned and LoadProfile has continued.
            Dispatcher.BeginInvoke(new Action(() => 
            {
                // The layout string is turned into UTF-8 bytes so the persistence manager can read
                // it as a stream.
                using (Stream s = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(settings.IsoDataGridTasks)))
                {
                    s.Position = 0;
                    ObjectStorage storage = PersistenceManager.GetStorage();
                    PersistenceManager manager = new PersistenceManager();
                    // Loads the stored layout into the element registered in persistence storage
                    // under "gvDataGridTasks". SaveToStorage then writes the result through
                    // _dataGridTasksSettings, so the LoadFromStorage call that LoadProfile queued
                    // afterwards reads it back.
                    manager.Load(storage.GetElement("gvDataGridTasks"), s);
                    _dataGridTasksSettings.SaveToStorage();
                }
            }));
        }

        /// <summary>
        /// Despite its name, this turns an XML string back into an object of type T with
        /// XmlSerializer. Invalid XML or a type mismatch throws InvalidOperationException.
        /// </summary>
        private static T SerializeFromString<T>(string xml)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(T));
            using (StringReader textReader = new StringReader(xml))
            {
                return (T)xmlSerializer.Deserialize(textReader);
            }
        }

        /// <summary>
        /// Captures the current Quick Access Toolbar as plain button descriptions that can be
        /// written as XAML. The command is kept only by its RoutedCommand name, and
        /// RestoreQuickAccessToolbarButtons maps that name back to a command.
        /// </summary>
        private QuickAccessToolbarButtonCollection GetQuickAccessToolbarButtons()
        {
            QuickAccessToolbarButtonCollection buttons = new QuickAccessToolbarButtonCollection();
            foreach (var item in Ribbon.QuickAccessToolBar.Items)
            {
                // The check compares exact runtime types, so subclasses of RibbonButton and other
                // toolbar items, such as separators or menus, are left out of the saved set.
                if (item.GetType() == typeof(RibbonButton))
                {
                    var qab = item as RibbonButton;
                    QuickAccessToolbarButton qaButton = new QuickAccessToolbarButton
                    {
                        Label = qab.Label,
                        KeyTip = qab.KeyTip,
                        LargeImageSource = qab.LargeImageSource,
                        SmallImageSource = qab.SmallImageSource,
                        ToolTip = qab.ToolTip,
                        ToolTipDescription = qab.ToolTipDescription,
                        QuickAccessToolBarId = qab.QuickAccessToolBarId,
                        RoutedCommandName = ((RoutedCommand)qab.Command).Name
                    };

                    buttons.Add(qaButton);
                }
            }
            return buttons;
        }

        /// <summary>
        /// Rebuilds the Quick Access Toolbar from a XAML string made from a
        /// QuickAccessToolbarButtonCollection. A null or empty string keeps the toolbar that is
        /// defined in XAML.
        /// </summary>
        private void RestoreQuickAccessToolbarButtons(String xmlButtonsDefinition)
        {
            if (String.IsNullOrEmpty(xmlButtonsDefinition))
            {
                return;
            }

            try
            {
                QuickAccessToolbarButtonCollection buttons = null;

                using (StringReader stringReader = new StringReader(xmlButtonsDefinition))
                {
                    XmlReader xmlReader = XmlReader.Create(stringReader);
                    // XamlReader.Load builds the collection object straight from the markup, so
                    // the string must hold a QuickAccessToolbarButtonCollection as its root
                    // element, or the cast throws.
                    buttons = (QuickAccessToolbarButtonCollection)XamlReader.Load(xmlReader);
                    xmlReader.Close();
                }

                if (buttons != null)
                {
                    // The existing items are removed from the end toward the start, so removing
                    // one never shifts the indices that are still to be visited.
                    for (int i = Ribbon.QuickAccessToolBar.Items.Count - 1; i >= 0; i--)
                    {
                        Ribbon.QuickAccessToolBar.Items.RemoveAt(i);
                    }

                    // Collects every public static property of DataCommands that holds a
                    // RoutedUICommand. This is the only set of commands a saved button can be
                    // bound to.
                    var commands = typeof(DataCommands)
                            .GetProperties(BindingFlags.Public | BindingFlags.Static)
                            .Select(prop => prop.GetValue(null, null))
                            .OfType<RoutedUICommand>();

                    foreach (var qab in buttons)
                    {
                        // Matched by command name. If no command has that name, the button is
                        // still added, but with a null Command.
                        ICommand command = commands.Where(p => p.Name == qab.RoutedCommandName).FirstOrDefault();
                        RibbonButton button = new RibbonButton
                        {
                            Label = qab.Label,
                            KeyTip = qab.KeyTip,
                            LargeImageSource = qab.LargeImageSource,
                            SmallImageSource = qab.SmallImageSource,
                            ToolTip = qab.ToolTip,
                            ToolTipDescription = qab.ToolTipDescription,
                            QuickAccessToolBarId = qab.QuickAccessToolBarId,
                            Command = command
                        };

                        Ribbon.QuickAccessToolBar.Items.Add(button);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Takes a snapshot of the unread tasks only while _lastUnReadTasks is null. Later calls
        /// keep the first snapshot until other code resets the field to null.
        /// </summary>
        private void SetLastUnredTasks()
        {
            if (_lastUnReadTasks == null)
            {
                // If _currentTasks is null, the list stays empty. It is still non-null, so the
                // snapshot is not taken again on the next call.
                IList<IAbstractTask> unReadTasks = new List<IAbstractTask>();

                if (_currentTasks != null)
                {
                    foreach (IAbstractTask abstractTask in _currentTasks)
                    {
                        // Only items of the concrete Task type can count as unread. Other
                        // IAbstractTask implementations are skipped.
                        Task task = abstractTask as Task;
                        if (task != null && task.UnRead)
                        {
                            unReadTasks.Add(task);
                        }
                    }
                }

                _lastUnReadTasks = unReadTasks;
            }
        }

        /// <summary>
        /// If the NotifyInvalidAlarms setting is on, shows a notice that not all alarms were
        /// processed. It does this by binding a new ErrorBar to the error bar text. When the
        /// setting is off, nothing is shown.
        /// </summary>
        private void ProcessInvalidAlarms()
        {
            if (Properties.Settings.Default.NotifyInvalidAlarms)
            {
                ErrorBar errorBar = new ErrorBar(new Exception(Strings.Exception_NotAllAlarmsProcessed),
                    Strings.Label_Initialization,
                    "MessageInvalidAlarms",
                    "ShowInvalidAlarms",
                    null);

                ErrorBarExceptionText.DataContext = errorBar;
            }
        }
        #endregion Methods

        #region Execute Task Commands

        #region NewTask

        private void NewTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void NewTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Entry NewTask_Executed.");
                }

                CreateNewTask(null);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at NewTask_Executed:", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion NewTask

        #region TaskFromTemplate

        private void NewTaskFromTemplate_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void NewTaskFromTemplate_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Entry NewTaskFromTemplate_Executed.");
                }

                CreateNewTaskFromTemplate(null);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at NewTaskFromTemplate_Executed:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion TaskFromTemplate

        #region SaveTask

        private void SaveTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Saving needs a selected task that the user may update. CommandManager calls this
            // again on UI changes, so the button state follows the selection.
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserUpdate;
        }

        private void SaveTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called SaveTask_Executed but has no current task");
                }

                return;
            }

            try
            {
                if (Logger.IsInfoEnabled)
                {
                    Logger.InfoFormat("SaveTask_Executed: current task {0}", CurrentTask);
                }

                // Focus moves to the grid before the save. An edit box that is still being edited
                // then loses focus, and a TextBox binding with the default LostFocus trigger
                // writes its value to the task before TaskInsertUpdate reads it.
                DataGridTasks.Focus();
                TaskInsertUpdate(CurrentTask);
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("SaveTask_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion SaveTask

        #region DeleteTask

        private void DeleteTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserDelete;
        }

        private void DeleteTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called DeleteTask_Executed but has no current task");
                }

                return;
            }

            try
            {
                // A task is treated as part of an unfinished recurring series when it is below 100
                // percent done and has a recurring parent. Example: DoneInPercent 40 with a
                // non-empty RecurringParentId picks the recurring prompt.
                bool hasRecurring = 
                    CurrentTask.DoneInPercent < 100 && 
                    CurrentTask.RecurringParentId != Guid.Empty;

                if (MessageBox.Show(hasRecurring ? 
                    Strings.MsgBox_AskDeleteRecurring : Strings.MsgBox_AskDelete, 
                    Strings.ApplicationTitle, 
                    MessageBoxButton.YesNo, 
                    MessageBoxImage.Question) == MessageBoxResult.Yes)
                {
                    // The row index is read before the task is removed from the list.
                    // SelectAnotherTask uses it to pick a neighbouring row once the deleted one is
                    // gone.
                    int index = DataGridTasks.Items.IndexOf(DataGridTasks.SelectedItem);

                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Delete task.");
                    }

                    // The repository delete runs first. If it throws, the task stays in
                    // _currentTasks and the error window is shown.
                    _taskRepository.Delete(CurrentTask as ITask);

                    _currentTasks.Remove(CurrentTask);

                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Select another task.");
                    }
                    SelectAnotherTask(index);

                    // For a recurring task, the whole task list is reloaded instead of only
                    // dropping the one row.
                    if (hasRecurring)
                    {
                        RefreshTasks(true);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("DeleteTask_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion DeleteTask

        #region DuplicateTask

        private void DuplicateTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserDuplicate;
        }

        private void DuplicateTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called DuplicateTask_Executed but has no current task");
                }

                return;
            }

            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Duplicate task.");
                }

                // Duplicate is called on the current task, and the same task is passed in as the
                // source. The copy is then persisted before it is added to the visible list.
                ITask duplicateTask = ((ITask)CurrentTask).Duplicate((ITask)CurrentTask);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Insert duplicated task into repository.");
                }

                _taskRepository.Insert(duplicateTask);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Insert duplicated task into current tasks.");
                }

                _currentTasks.Add(duplicateTask);

                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Set CurrentTask is duplicated task.");
                }

                // The copy becomes the current task, and focus goes to the subject box of
                // whichever details panel the active profile shows.
                CurrentTask = duplicateTask;

                if (_currentProfile == ProfileEnum.Normal)
                {
                    TaskDetails.txtSubject.Focus();
                }
                else if (_currentProfile == ProfileEnum.Compact)
                {
                    TaskDetailsCompact.txtSubject.Focus();
                }
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("DuplicateTask_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion DuplicateTask

        #region TransferToOutlook

        private void TransferToOutlook_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserTransferToOutlook;
        }

        private void TransferToOutlook_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called TransferToOutlook_Executed but has no current task");
                }

                return;
            }

            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Transfer task to Outlook.");
                }

                // The COM object is created late through its ProgID, once, and reused for later
                // transfers. If the ProgID is not registered, GetTypeFromProgID returns null and
                // CreateInstance throws. That is caught here and reported as OutlookSync not being
                // registered.
                if (_orgOlscSync == null)
                {
                    try
                    {
                        _orgOlscSync = Activator.CreateInstance(Type.GetTypeFromProgID("orgOLS.CSync"));
                    }
                    catch
                    {
                        Logger.Error("braraVio OutlookSync is not registered or installed!");
                        ErrorWindow.ShowErrorWindow(new Exception(Strings.Exception_OutlookSyncNotRegistered));
                        return;
                    }
                }
                // The call is bound late on the COM object. It passes the database and the task Id
                // as a string.
                _orgOlscSync.CreateOutlookTask(_database, CurrentTask.Id.ToString());
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("TransferToOutlook_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        #endregion TransferToOutlook
        #region CancelTask

        private void CancelTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Cancel is offered only when there is something to discard: a task that was never
            // saved, or one with unsaved changes.
            e.CanExecute = HasCurrentTask && (CurrentTask.IsNew || CurrentTask.IsDirty);
        }

        private void CancelTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (!HasCurrentTask && !CurrentTask.IsDirty)
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called CancelTask_Executed but has no current task or current task is not dirty");
                }

                return;
            }

            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Called CancelTask_Executed");
                }
                int index;
                // A task that was never saved has no stored copy to reload, so it is removed from
                // the list, and a neighbouring row is selected by the index taken before the
                // removal.
                if (CurrentTask.IsNew)
                {
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Remove new task.");
                    }

                    index = DataGridTasks.Items.IndexOf(DataGridTasks.SelectedItem);
                    _currentTasks.Remove(CurrentTask);
                    SelectAnotherTask(index);

                    return;
                }

                IAbstractTask selectedTask = CurrentTask;
                // A saved task is reloaded from the data source, which discards its in-memory
                // edits. The current task is replaced only when the reload returns a task.
                IAbstractTask task = RefreshTask(selectedTask);

                if (task != null)
                {
                    CurrentTask = task;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("CancelTask_Executed: Exception at task {0}", CurrentTask), ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion CancelTask

        #region RefreshTasks

        private void RefreshTasks_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        private void RefreshTasks_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry RefreshTasks_Executed");
            }
            try
            {
                RefreshTasks();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at RefreshTasks_Executed:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion RefreshTasks

        #region ShowTaskInApplication

        private void ShowTaskInApplication_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // This command is enabled only when _data is set. The link itself is checked later, in
            // the Executed handler.
            e.CanExecute = _data != null;
        }

        private void ShowTaskInApplication_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry ShowTaskInApplication_Executed");
            }

            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Select the task of the record link.");
                }

                // The command comes from a button in a grid row, so the button's DataContext is
                // that row's task. That task is selected first, before the parameter is checked.
                IAbstractTask task = (e.OriginalSource as Button).DataContext as IAbstractTask;
                DataGridTasks.SelectedItem = task;

                // The command parameter must be a RecordLink, and the task must allow record
                // links. Otherwise nothing is opened beyond the row selection above.
                if (e.Parameter == null || !(e.Parameter is RecordLink) || !task.IsRecordLinkEnabled)
                {
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("Called ShowTaskInApplication_Executed but has no RecordLink or task has no valid RecordLink.");
                    }

                    return;
                }

                RecordLink recordLink = e.Parameter as RecordLink;
                if (!recordLink.IsEmpty)
                {
                    // Links whose table name equals OneNoteTableIdentifier open a OneNote page
                    // through a OneNoteTasks helper that is created on first use. All other links
                    // go to the record link service.
                    if (recordLink.TableName == OneNoteTableIdentifier)
                    {
                        if (_oneNoteTasks == null)
                        {
                            _oneNoteTasks = new OneNoteTasks();
                        }

                        _oneNoteTasks.ShowOneNotePage(recordLink.RecordIdOrOid);
                    }
                    else
                    {
                        _recordLinkService.ShowInApplication(recordLink);
                    }
                }
                else
                {
                    if (Logger.IsDebugEnabled)
                    {
                        Logger.Debug("RecordLink is empty.");
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at ShowTaskInApplication_Executed:", ex);

                // Errors here go to the error bar, not to a modal window. The bar receives the
                // command name and the original event args.
                ErrorBar errorBar = new ErrorBar(ex,
                   Strings.Label_ApplicationActivate,
                   "ShowTaskInApplication",
                   e);

                ErrorBarExceptionText.DataContext = errorBar;
            }
        }
        #endregion ShowTaskInApplication

        #region Categories

        /// <summary>
        /// Only members of the group named "Administratoren" may edit categories. The command stays
        /// disabled while the task repository is not set.
        /// </summary>
        private void EditCategories_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;

            if (_taskRepository == null)
            {
                return;
            }

            Group adminGroup = _userRepository.GetCurrentUser().Groups.Where(g => g.Name == "Administratoren").FirstOrDefault();
            e.CanExecute = adminGroup != null;
        }

        private void EditCategories_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry EditCategories_Executed");
            }

            try
            {
                // The dialog is owned by the window that hosts this control when there is one.
                // Otherwise it is centred on the screen.
                Window parentWindow = Window.GetWindow(this);
                EditPersistVarWindow editPersistVarWindow = new EditPersistVarWindow();

                if (parentWindow != null)
                {
                    editPersistVarWindow.Owner = parentWindow;
                }
                else
                {
                    editPersistVarWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                }

                // The category list is stored under a name held on the task. Without a current
                // task, a new Task supplies that name.
                if (CurrentTask != null)
                {
                    editPersistVarWindow.Initialize(_persistVarRepository, CurrentTask.CategoryPersistVarName, Strings.WindowTitle_EditCategories);
                }
                else
                {
                    Task task = new Task();
                    editPersistVarWindow.Initialize(_persistVarRepository, task.CategoryPersistVarName, Strings.WindowTitle_EditCategories);
                }

                // ShowDialog blocks until the editor closes, so the refresh below sees the edited
                // categories.
                editPersistVarWindow.ShowDialog();

                if (CurrentTask != null)
                {
                    // Both details panels get fresh category lists, because either one may be
                    // shown depending on the profile.
                    TaskDetails.cmbCategories.ItemsSource = CurrentTask.GetCategoryList(_persistVarRepository);
                    TaskDetailsCompact.cmbCategories.ItemsSource = CurrentTask.GetCategoryList(_persistVarRepository);
                }

                // Refresh the Category filter item source list
                CategoryFilterList = CategoryFilterItemsSource();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at EditCategories_Executed:", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        #endregion Categories

        #region RemindWindow

        private void ShowRemindWindow_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Always enabled, so the command never depends on a selected task.
            e.CanExecute = true;
        }
        #endregion RemindWindow

        #endregion Execute Task Commands
    }
}
