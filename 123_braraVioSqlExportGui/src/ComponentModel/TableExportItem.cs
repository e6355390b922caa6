/*
 * Keeps a table's id, name and expected count, fixed at construction, plus a current count that
 * notifies bindings each time it is set, so the listed progress can move as the export advances.
 */
using System;
using System.ComponentModel;

namespace braraVio.SqlExport.Gui.ComponentModel
{
    /// <summary>
    /// The progress of one table's export, as the export page lists it.
    /// </summary>
    public class TableExportItem : INotifyPropertyChanged
    {
        private int _currentCount;

        public TableExportItem(Guid tableObjectId, string tableName, int expectedCount)
        {
            TableObjectId = tableObjectId;
            TableName = tableName;
            ExpectedCount = expectedCount;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Guid TableObjectId { get; }

        public string TableName { get; }

        public int ExpectedCount { get; }

        public int CurrentCount
        {
            get => _currentCount;
            set
            {
                _currentCount = value;
                // The event fires on every set, even when the new count equals the old one.
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(CurrentCount)));
            }
        }
    }
}
