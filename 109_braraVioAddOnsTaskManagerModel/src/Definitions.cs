namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Contains all important definitions.
    /// </summary>
    public static class Definitions
    {
        /// <summary>
        /// Name of the propery in tlBenutzerEinstellungen that defines how often the tasks will be refreshed.
        /// </summary>
        public static string PropNameTasksRefreshPeriod { get { return "OSTM_TasksRefreshPeriod"; } }

        /// <summary>
        /// Name of the property in tlBenutzerEinstellungen that defines how often to check for reminder.
        /// </summary>
        public static string PropNameReminderCheckPeriod { get { return "OSTM_ReminderCheckPeriod"; } }

        /// <summary>
        /// Gets name of the version property.
        /// </summary>
        public static string VersionPromertyName { get { return "OSTM_Version"; } }

        /// <summary>
        /// Gets the version string of the required TaskManager's version in database.
        /// </summary>
        public static string RequiredTaskManagersVersionInDb { get { return "2.4.0.0"; } }
    }
}
