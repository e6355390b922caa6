/*
 * Declares nine routed UI commands for filtering the task list: completed, user, group and
 * delegated tasks, plus upcoming tasks for all dates, today, next week, next month or a
 * user-defined range. Each command is created once by the static constructor with display text, a
 * command name and FilterCommands as its owner type. The fields are public and static, so every
 * binding that reads them shares the same command instances.
 */
using System.Windows.Input;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Static class that defines the filter commands.
    /// </summary>
    public static class FilterCommands
    {
        static FilterCommands()
        {
            // The command's Name is ShowCompletedTasks while the field is ShowCompleteTasks.
            // Anything that looks the command up by name must use the former.
            ShowCompleteTasks = new RoutedUICommand("Show completed tasks", "ShowCompletedTasks", typeof(FilterCommands));
            ShowUserTasks = new RoutedUICommand("Show user tasks", "ShowUserTasks", typeof(FilterCommands));
            ShowGroupTasks = new RoutedUICommand("Show group tasks", "ShowGroupTasks", typeof(FilterCommands));
            ShowDelegatedTasks = new RoutedUICommand("Show delegated tasks", "ShowDelegatedTasks", typeof(FilterCommands));
            ShowUpcomingTasksAll = new RoutedUICommand("Show Upcoming Tasks All", "ShowUpcomingTasksAll", typeof(FilterCommands));
            ShowUpcomingTasksToday = new RoutedUICommand("Show Upcoming Tasks Today", "ShowUpcomingTasksToday", typeof(FilterCommands));
            ShowUpcomingTasksNextWeek = new RoutedUICommand("Show Upcoming Tasks Next Week", "ShowUpcomingTasksNextWeek", typeof(FilterCommands));
            ShowUpcomingTasksNextMonth = new RoutedUICommand("Show Upcoming Tasks Next Month", "ShowUpcomingTasksNextMonth", typeof(FilterCommands));
            ShowUpcomingTasksUserDefined = new RoutedUICommand("Show Upcoming Tasks User Defined", "ShowUpcomingTasksUserDefined", typeof(FilterCommands));
        }

        /// <summary>
        /// These fields are not readonly. Assigning a new command to one would detach it from
        /// bindings that already hold the old instance.
        /// </summary>
        public static RoutedUICommand ShowCompleteTasks;

        public static RoutedUICommand ShowUserTasks;

        public static RoutedUICommand ShowGroupTasks;

        public static RoutedUICommand ShowDelegatedTasks;

        public static RoutedUICommand ShowUpcomingTasksAll;

        public static RoutedUICommand ShowUpcomingTasksToday;

        public static RoutedUICommand ShowUpcomingTasksNextWeek;

        public static RoutedUICommand ShowUpcomingTasksNextMonth;

        public static RoutedUICommand ShowUpcomingTasksUserDefined;
    }
}
