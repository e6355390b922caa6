/*
 * Holds the data of one table-export event: the action, the table it concerns, and expected or
 * current counts. The getters are read-only, so the values are fixed once constructed. Each
 * constructor sets only the values its kind of event needs. The rest keep their defaults: zero,
 * false, null or Guid.Empty.
 */
using System;

namespace braraVio.SqlExport.Engine
{
    public class TableExportEventArgs : EventArgs
    {
        public int CurrentCount { get; }
        public int ExpectedCount { get; }
        public bool Success { get; }
        public string TableName { get; }
        public Guid TableObjectId { get; }
        public TableExportEventAction Action { get; }

        public override string ToString()
        {
            // TableName and Success do not appear in this text.
            return $"TableExportEventArgs: {Action} {TableObjectId}|{ExpectedCount}|{CurrentCount}";
        }

        /// <summary>
        /// Sets only the action and the expected number, so TableObjectId stays Guid.Empty and
        /// TableName null.
        /// </summary>
        public TableExportEventArgs(TableExportEventAction action, int expectedTables)
{
            Action = action;
            ExpectedCount = expectedTables;
        }

        public TableExportEventArgs(TableExportEventAction action, Guid tableObjectId, bool success = false)
        {
            Action = action;
            Success = success;
            TableObjectId = tableObjectId;
        }

        public TableExportEventArgs(TableExportEventAction action, Guid tableObjectId, string tableName, int expectedCount, bool success = false)
        {
            Action = action;
            ExpectedCount = expectedCount;
            Success = success;
            TableName = tableName;
            TableObjectId = tableObjectId;
        }

        /// <summary>
        /// Progress form: Success stays false and TableName null.
        /// </summary>
        public TableExportEventArgs(TableExportEventAction action, Guid tableObjectId, int expectedCount, int currentCount)
        {
            Action = action;
            CurrentCount = currentCount;
            ExpectedCount = expectedCount;
            TableObjectId = tableObjectId;
        }
    }
}
