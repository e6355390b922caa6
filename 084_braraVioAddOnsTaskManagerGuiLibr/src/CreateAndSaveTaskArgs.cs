using braraVio.Interop.DbServer;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Contains arguments for name and arguments of an function called for saving a task
    /// </summary>
    public class CreateAndSaveTaskArgs
    {
        /// <summary>
        /// Gets or sets the subject of the task.
        /// </summary>
        /// <value>
        /// The subject of the task.
        /// </value>
        public string Subject;
        /// <summary>
        /// Gets or sets the responsible user for the task.
        /// </summary>
        /// <value>
        /// The responsible user for the task.
        /// </value>
        public User ResponsibleUser;
        /// <summary>
        /// Gets or sets the responsible group for the task.
        /// </summary>
        /// <value>
        /// The responsible group for the task.
        /// </value>
        public Permission ResponsibleGroup;
        /// <summary>
        /// Gets or sets a value indicating whether [link to record].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [link to record]; otherwise, <c>false</c>.
        /// </value>
        public bool LinkToRecord;
        /// <summary>
        /// Gets or sets the table.
        /// </summary>
        /// <value>
        /// The table.
        /// </value>
        public Table Table;
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        /// <value>
        /// The id.
        /// </value>
        public string Id;

        /// <summary>
        /// Gets or sets the type of the task.
        /// </summary>
        /// <value>
        /// The type of the task.
        /// </value>
        public string TaskType;

        /// <summary>
        /// Gets or sets the name of the responsible user.
        /// </summary>
        /// <value>
        /// The name of the responsible user.
        /// </value>
        public string ResponsibleUserName;

        /// <summary>
        /// Gets or sets the name of the responsible group.
        /// </summary>
        /// <value>
        /// The name of the responsible group.
        /// </value>
        public string ResponsibleGroupName;

        /// <summary>
        /// Gets or sets the link description.
        /// </summary>
        /// <value>
        /// The link description.
        /// </value>
        public string LinkDescription;

        /// <summary>
        /// Initializes a new instance of the <see cref="CreateAndSaveTaskArgs"/> class.
        /// </summary>
        /// <param name="subject">The subject.</param>
        /// <param name="responsibleUser">The responsible user.</param>
        /// <param name="responsibleGroup">The responsible group.</param>
        /// <param name="linkToRecord">if set to <c>true</c> link task to record.</param>
        /// <param name="table">The table.</param>
        /// <param name="id">The id.</param>
        public CreateAndSaveTaskArgs(string subject, User responsibleUser, Permission responsibleGroup, bool linkToRecord, Table table, string id)
        {
            // Used for record-bound tasks. The name fields, TaskType and LinkDescription stay null
            // here.
            Subject = subject;
            ResponsibleUser = responsibleUser;
            ResponsibleGroup = responsibleGroup;
            LinkToRecord = linkToRecord;
            Table = table;
            Id = id;
        }

        /// <summary>
        /// Used for tasks identified only by names. The page id is stored in Id. ResponsibleUser,
        /// ResponsibleGroup and Table stay null, and LinkToRecord stays false.
        /// </summary>
        public CreateAndSaveTaskArgs(string subject, string responsibleUserName, string responsibleGroupName, string oneNotePageId, string taskType, string linkDescription)
        {
            Subject = subject;
            ResponsibleUserName = responsibleUserName;
            ResponsibleGroupName = responsibleGroupName;
            Id = oneNotePageId;
            TaskType = taskType;
            LinkDescription = linkDescription;
        }
    }
}
