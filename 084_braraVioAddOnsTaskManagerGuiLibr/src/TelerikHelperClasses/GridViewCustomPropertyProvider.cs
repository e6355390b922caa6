/*
 * Saves and restores the column layout of a RadGridView for Telerik's persistence framework.
 * GetCustomProperties declares a single "Columns" property. ProvideValue snapshots the grid's
 * columns into that property when saving, and RestoreValue applies the snapshot back when loading.
 * Columns are matched by UniqueName, so a column without one is neither saved nor restored.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using GridViewColumn = Telerik.Windows.Controls.GridViewColumn;
using Telerik.Windows.Persistence.Services;

namespace braraVio.AddOns.TaskManager.Gui.Library.TelerikHelperClasses
{
    /// <summary>
    /// What the persistence framework keeps of the task grid (storage ID gvDataGridTasks): the
    /// order, width and visibility of its columns, which the user changes and which the grid's
    /// ColumnReordered and ColumnWidthChanged handlers save.
    /// </summary>
    public class GridViewCustomPropertyProvider : ICustomPropertyProvider
    {
        public class ColumnSetting
        {
            public string UniqueName { get; set; }
            public int DisplayIndex { get; set; }
            public double Width { get; set; }
            public bool IsVisible { get; set; }
        }

        public CustomPropertyInfo[] GetCustomProperties()
            => new[] { new CustomPropertyInfo("Columns", typeof(List<ColumnSetting>)) };

        /// <summary>
        /// ActualWidth is the rendered width, so a star or auto width is saved as its current pixel
        /// value.
        /// </summary>
        public object ProvideValue(CustomPropertyInfo customPropertyInfo, object context)
            => ((RadGridView)context).Columns.OfType<GridViewColumn>().Where(c => c.UniqueName != null)
                .Select(c => new ColumnSetting { UniqueName = c.UniqueName, DisplayIndex = c.DisplayIndex, Width = c.ActualWidth, IsVisible = c.IsVisible })
                .ToList();

        public void RestoreValue(CustomPropertyInfo customPropertyInfo, object context, object value)
        {
            var columns = ((RadGridView)context).Columns.OfType<GridViewColumn>().ToList();
            // Applying in ascending DisplayIndex places lower positions first.
            foreach (var setting in ((List<ColumnSetting>)value).OrderBy(s => s.DisplayIndex))
            {
                var column = columns.FirstOrDefault(c => c.UniqueName == setting.UniqueName);
                if (column == null) continue;
                column.IsVisible = setting.IsVisible;
                // A saved width of 0 or less keeps the column's current width.
                if (setting.Width > 0) column.Width = new DataGridLength(setting.Width);
                // Out-of-range indexes are skipped: with 5 columns, a saved index of 5 leaves the
                // column where it is.
                if (setting.DisplayIndex < columns.Count) column.DisplayIndex = setting.DisplayIndex;
            }
        }
    }
}
