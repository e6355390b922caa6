using System;
using System.Linq;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// Removal of a column by id, which Remove(IWorkspaceColumn) hands on to.
    /// </summary>
    public partial class Workspace
    {
        /// <summary>
        /// Takes the column out of the workspace; a stored column is deleted on the next save, and
        /// the columns after it close up.
        /// </summary>
        public Boolean Remove(Guid objectId)
        {
            var column = ColumnElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (column == null)
                return false;

            ColumnElements.Remove(column);
            if (column.UniqueId != 0)
                DeletedColumns.Add(column);
            ReorderPositions(column.Position);
            return true;
        }
    }
}
