using System.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Desktop.Design.Contracts;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// The positional Add of dialog elements, the counterpart of Add(ILayoutColumn, int).
    /// </summary>
    public partial class LayoutFrame
    {
        /// <summary>
        /// Adds the element at the position; a negative or too large position appends it, and the
        /// elements are then renumbered 0..n-1.
        /// </summary>
        public void Add(ILayoutElement element, int position)
        {
            var entry = Guard.ArgumentIsOfType<LayoutElement>(element);
            if (_dialogElements != null && _dialogElements.Any(p => p.ObjectId == entry.ObjectId))
                throw new DuplicateEntryException(entry.ObjectId);

            lock (_syncLock)
            {
                SetReadonly(true);
                try
                {
                    entry.FrameElement = this;
                    entry.ParentObjectId = ObjectId;
                    if (position > DialogElements.Count || position < 0)
                        position = DialogElements.Count;

                    // Inserted before the entries at that position, which then move up.
                    foreach (var other in DialogElements.Where(p => p.Position >= position))
                        other.Position++;
                    entry.Position = position;
                    DialogElements.Add(entry);
                    DeletedElements.Remove(entry);
                    ReorderElements();
                }
                finally
                {
                    SetReadonly(false);
                }
            }
        }
    }
}
