/*
 * Defines the application's routed UI commands as static properties, all created once in the
 * static constructor with an English text, a command name and DataCommands as owner type. Most
 * commands get one keyboard gesture; the Ctrl gestures carry a display string built from localized
 * modifier names. The commands from ColumnChooser onward get no gesture and run only when a
 * control or code invokes them. Views attach behaviour by adding CommandBindings for these shared
 * instances.
 */
using System.Windows.Input;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Zusatzliche Befehle die auf den aktullen Daten arbeiten
    /// </summary>
    public static class DataCommands
    {
        /// <summary>
        /// Runs once, before the first access to any member, so every property is already set when
        /// XAML or code reads it. Adding a command needs both an assignment here and a property
        /// below.
        /// </summary>
        static DataCommands()
        {
            NewTask = new RoutedUICommand("New task", "NewTask", typeof(DataCommands));
            // The third KeyGesture argument is only the text shown to the user, for example the
            // localized Ctrl name plus "+N"; the key and the modifiers decide what triggers the
            // command.
            NewTask.InputGestures.Add(new KeyGesture(Key.N, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+N"));
            NewTaskFromTemplate = new RoutedUICommand("New task form template", "NewTaskFromTemplate", typeof(DataCommands));
            // Ctrl+Shift+N differs from NewTask's Ctrl+N only by Shift, so the two stay distinct;
            // the display text joins the localized Ctrl and Shift names with "+".
            NewTaskFromTemplate.InputGestures.Add(new KeyGesture(Key.N, ModifierKeys.Control | ModifierKeys.Shift, Strings.ModifierKey_Ctrl + "+" + Strings.ModifierKey_Shift + "+N"));
            SaveTask = new RoutedUICommand("Save task", "SaveTask", typeof(DataCommands));
            SaveTask.InputGestures.Add(new KeyGesture(Key.S, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+S"));
            DeleteTask = new RoutedUICommand("Delete task", "DeleteTask", typeof(DataCommands));
            DeleteTask.InputGestures.Add(new KeyGesture(Key.L, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+L"));
            DuplicateTask = new RoutedUICommand("Duplicate task", "DuplicateTask", typeof(DataCommands));
            // Ctrl+D here and Alt+D for DelegateTask share the key and differ only in modifier.
            // The same holds for Ctrl+R and Alt+R, and for Ctrl+A and Alt+A, so changing one
            // modifier can make two commands claim the same gesture.
            DuplicateTask.InputGestures.Add(new KeyGesture(Key.D, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+D"));
            TransferToOutlook = new RoutedUICommand("Transfer to Outlook", "TransferToOutlook", typeof(DataCommands));
            TransferToOutlook.InputGestures.Add(new KeyGesture(Key.T, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+T"));
            // The command's Name is CancelTaskEdit, not the property name, so any lookup by Name
            // must use that string.
            CancelTask = new RoutedUICommand("Cancel task edit", "CancelTaskEdit", typeof(DataCommands));
            // Escape, F5, Alt+F4 and the Alt gestures below are created without a display string,
            // unlike the Ctrl gestures.
            CancelTask.InputGestures.Add(new KeyGesture(Key.Escape));
            RefreshTasks = new RoutedUICommand("Refresh task list", "RefreshTasks", typeof(DataCommands));
            RefreshTasks.InputGestures.Add(new KeyGesture(Key.F5));
            LinkTaskToRecord = new RoutedUICommand("Link task to record", "LinkTaskToRecord", typeof(DataCommands));
            LinkTaskToRecord.InputGestures.Add(new KeyGesture(Key.Q, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+Q"));
            DeleteLinkToRecord = new RoutedUICommand("Delete link to record", "DeleteLinkToRecord", typeof(DataCommands));
            DeleteLinkToRecord.InputGestures.Add(new KeyGesture(Key.W, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+W"));
            ShowTaskInApplication = new RoutedUICommand("Show task in application", "ShowTaskInApplication", typeof(DataCommands));
            ShowTaskInApplication.InputGestures.Add(new KeyGesture(Key.A, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+A"));
            CloseApplication = new RoutedUICommand("Close application", "CloseApplication", typeof(DataCommands));
            CloseApplication.InputGestures.Add(new KeyGesture(Key.F4, ModifierKeys.Alt));
            EditCategories = new RoutedUICommand("Edit categories", "EditCategories", typeof(DataCommands));
            EditCategories.InputGestures.Add(new KeyGesture(Key.K, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+K"));
            DelegateTask = new RoutedUICommand("Delegate task", "DelegateTask", typeof(DataCommands));
            DelegateTask.InputGestures.Add(new KeyGesture(Key.D, ModifierKeys.Alt));
            ShowRemindWindow = new RoutedUICommand("Show remind window", "ShowRemindWindow", typeof(DataCommands));
            ShowRemindWindow.InputGestures.Add(new KeyGesture(Key.M, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+M"));
            StandardView = new RoutedUICommand("Standard view", "StandardView", typeof(DataCommands));
            // Alt+Up and Alt+Down share the Alt modifier and differ only by arrow key.
            StandardView.InputGestures.Add(new KeyGesture(Key.Up, ModifierKeys.Alt));
            CompactView = new RoutedUICommand("Compact view", "CompactView", typeof(DataCommands));
            CompactView.InputGestures.Add(new KeyGesture(Key.Down, ModifierKeys.Alt));
            MarkAsReadUnread = new RoutedUICommand("Mark task as read/unread", "MarkAsReadUnread", typeof(DataCommands));
            MarkAsReadUnread.InputGestures.Add(new KeyGesture(Key.R, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+R"));
            SelectCurrentUser = new RoutedUICommand("Select current user", "SelectCurrentUser", typeof(DataCommands));
            SelectCurrentUser.InputGestures.Add(new KeyGesture(Key.U, ModifierKeys.Alt));
            CompactAlarmDetails = new RoutedUICommand("Compact alarm details", "CompactAlarmDetails", typeof(DataCommands));
            CompactAlarmDetails.InputGestures.Add(new KeyGesture(Key.A, ModifierKeys.Alt));
            UserSettings = new RoutedUICommand("User settings", "UserSettings", typeof(DataCommands));
            UserSettings.InputGestures.Add(new KeyGesture(Key.E, ModifierKeys.Control, Strings.ModifierKey_Ctrl + "+E"));
            RepeatTask = new RoutedUICommand("Repeat task", "RepeatTask", typeof(DataCommands));
            RepeatTask.InputGestures.Add(new KeyGesture(Key.R, ModifierKeys.Alt));
            // From here on no input gesture is added, so these commands have no keyboard shortcut
            // of their own.
            ColumnChooser = new RoutedUICommand("Column chooser", "ColumnChooser", typeof(DataCommands));
            InvalidAlarmsInfo = new RoutedUICommand("Invalid alarms info", "InvalidAlarmsInfo", typeof(DataCommands));
            AppInfo = new RoutedUICommand("About task manager", "AppInfo", typeof(DataCommands));
            // GetValue through DownValue are created the same way, with text and name only.
            GetValue = new RoutedUICommand("Get value", "GetValue", typeof(DataCommands));
            ReplaceValue = new RoutedUICommand("Replace value", "ReplaceValue", typeof(DataCommands));
            AddValue = new RoutedUICommand("Add value", "AddValue", typeof(DataCommands));
            RemoveValue = new RoutedUICommand("Remove value", "RemoveValue", typeof(DataCommands));
            SortValues = new RoutedUICommand("Sort values", "SortValues", typeof(DataCommands));
            UpValue = new RoutedUICommand("Up value", "UpValue", typeof(DataCommands));
            DownValue = new RoutedUICommand("Down value", "DownValue", typeof(DataCommands));
            Snooze = new RoutedUICommand("Snooze", "Snooze", typeof(DataCommands));

        }

        /// <summary>
        /// Each setter is private and is only assigned in the static constructor, so all code
        /// shares one instance per command, and CommandBindings match against that instance.
        /// </summary>
        public static RoutedUICommand NewTask { get; private set; }
        public static RoutedUICommand NewTaskFromTemplate { get; private set; }
        public static RoutedUICommand SaveTask { get; private set; }
        public static RoutedUICommand DeleteTask { get; private set; }
        public static RoutedUICommand DuplicateTask { get; private set; }
        public static RoutedUICommand TransferToOutlook { get; private set; }
        public static RoutedUICommand CancelTask { get; private set; }
        public static RoutedUICommand RefreshTasks { get; private set; }
        public static RoutedUICommand LinkTaskToRecord { get; private set; }
        public static RoutedUICommand DeleteLinkToRecord { get; private set; }
        public static RoutedUICommand CloseApplication { get; private set; }
        public static RoutedUICommand ShowTaskInApplication { get; private set; }
        public static RoutedUICommand EditCategories { get; private set; }
        public static RoutedUICommand DelegateTask { get; private set; }
        public static RoutedUICommand ShowRemindWindow { get; private set; }
        public static RoutedUICommand StandardView { get; private set; }
        public static RoutedUICommand CompactView { get; private set; }
        public static RoutedUICommand MarkAsReadUnread { get; private set; }
        public static RoutedUICommand SelectCurrentUser { get; private set; }
        public static RoutedUICommand CompactAlarmDetails { get; private set; }
        public static RoutedUICommand UserSettings { get; private set; }
        public static RoutedUICommand RepeatTask { get; private set; }
        /// <summary>
        /// This property has the same name as the ColumnChooser control class in the namespace;
        /// inside DataCommands the simple name refers to the property.
        /// </summary>
        public static RoutedUICommand ColumnChooser { get; private set; }
        public static RoutedUICommand InvalidAlarmsInfo { get; private set; }
        public static RoutedUICommand AppInfo { get; private set; }
        public static RoutedUICommand GetValue { get; private set; }
        public static RoutedUICommand ReplaceValue { get; private set; }
        public static RoutedUICommand AddValue { get; private set; }
        public static RoutedUICommand RemoveValue { get; private set; }
        public static RoutedUICommand SortValues { get; private set; }
        public static RoutedUICommand UpValue { get; private set; }
        public static RoutedUICommand DownValue { get; private set; }
        public static RoutedUICommand Snooze { get; private set; }
    }
}
