namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// The invalid alarm entity
    /// </summary>
    public class InvalidAlarm
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public InvalidAlarm()
        { }

        /// <summary>
        /// Constructor with full initialization
        /// </summary>
        /// <param name="tableName">Table name where the alarm exist</param>
        /// <param name="alarmName">The name of the alarm</param>
        /// <param name="messageExp">The expression message</param>
        /// <param name="responsibleExp">The expression responsible</param>
        /// <param name="completeExp">The expression complete</param>
        /// <param name="dueDateExp">The expression due date</param>
        /// <param name="preAlarmExp">The expression pre-alarm</param>
        public InvalidAlarm(string tableName, string alarmName, string messageExp, string responsibleExp, string completeExp, string dueDateExp, string preAlarmExp)
        {
            // Only stores the values. InvalidExpression is left at AllCorrect until it is set
            // separately.
            TableName = tableName;
            AlarmName = alarmName;
            MessageExp = messageExp;
            ResponsibleExp = responsibleExp;
            CompleteExp = completeExp;
            DueDateExp = dueDateExp;
            PreAlarmExp = preAlarmExp;
        }

        #region Properties

        /// <summary>
        /// Gets or sets the table name
        /// </summary>
        public string TableName { get; set; }

        /// <summary>
        /// Gets or sets the alarm name
        /// </summary>
        public string AlarmName { get; set; }

        /// <summary>
        /// Gets or sets the message expression
        /// </summary>
        public string MessageExp { get; set; }

        /// <summary>
        /// Gets or sets the responsible expression
        /// </summary>
        public string ResponsibleExp { get; set; }

        /// <summary>
        /// Gets or sets the complete expression
        /// </summary>
        public string CompleteExp { get; set; }

        /// <summary>
        /// Gets or sets the due date expression
        /// </summary>
        public string DueDateExp { get; set; }

        /// <summary>
        /// Gets or sets the preAlarm expression
        /// </summary>
        public string PreAlarmExp { get; set; }

        /// <summary>
        /// Gets or sets the invalid expression property
        /// </summary>
        public InvalidExpressionEnum InvalidExpression { get; set; }

        #endregion 
        
        /// <summary>
        /// The invalid expression  enumerator
        /// </summary>
        public enum InvalidExpressionEnum
        {
            /// <summary>
            /// Each non-zero value names the single expression property that holds the invalid
            /// text. AllCorrect, the default, means none of them is invalid.
            /// </summary>
            AllCorrect = 0,
            MessageExp = 1,
            ResponsibleExp = 2,
            CompleteExp = 3,
            DueDateExp = 4,
            PreAlarmExp = 5,
            Valid = AllCorrect   // 100's spelling
        }
    }

}
