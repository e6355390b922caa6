namespace braraVio.AddOns.TaskManager.Gui.Library
{
    public partial class MainWindow
    {
        /// <summary>
        /// The CRM reports an appointment created through its Outlook synchronisation (the COM
        /// class's command CreateAppointment): the task list is read anew, so the task shows.
        /// </summary>
        public void CreateGpdTaskFromOutlook()
        {
            RefreshTasks();
        }

        /// <summary>
        /// The CRM reports an appointment changed through its Outlook synchronisation (command
        /// EditAppointment): the task list is read anew.
        /// </summary>
        public void UpdateGpdTaskFromOutlook()
        {
            RefreshTasks();
        }
    }
}
