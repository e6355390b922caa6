/*
 * Event data naming the table that changed and, optionally, the record; IAlarmRepository raises
 * RefreshAlarms with it.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.EventArguments
{
    public class AlarmTableChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Leaves RecordOid null; only the two-argument constructor sets it.
        /// </summary>
        public AlarmTableChangedEventArgs(string tableName)
        {
            TableName = tableName;
        }

        public AlarmTableChangedEventArgs(string tableName, string recordOid)
        {
            TableName = tableName;
            RecordOid = recordOid;
        }

        public string TableName { get; set; }
        public string RecordOid { get; set; }
    }
}
