using System.Linq;
using System.Windows;
using braraVio.ePost.Contracts.DragDrop.Utilities;

namespace braraVio.ePost.Contracts.DragDrop
{
    /// <summary>
    /// This class is intended to be inherited for new implementations of a drag handler.
    /// </summary>
    public class DefaultDragHandler : IDragSource
    {
        /// <summary>
        /// Chooses the drag payload from how many source items there are.
        /// </summary>
        public virtual void StartDrag(IDragInfo dragInfo)
        {
            // SourceItems is enumerated here and again below.
            int count = dragInfo.SourceItems.Cast<object>().Count();

            if (count == 1)
            {
                // A single item is dragged as the item itself, not wrapped in a list.
                dragInfo.Data = dragInfo.SourceItems.Cast<object>().First();
            }
            else if (count > 1)
            {
                // Two or more items go into one list built from the source items.
                dragInfo.Data = TypeUtilities.CreateDynamicallyTypedList(dragInfo.SourceItems);
            }

            // With zero items, Data is left as it was, so the effects follow any value already in
            // Data.
            dragInfo.Effects = (dragInfo.Data != null) ? DragDropEffects.Copy | DragDropEffects.Move : DragDropEffects.None;
        }

        /// <summary>
        /// Does nothing after a drop; derived handlers override it.
        /// </summary>
        public virtual void Dropped(IDropInfo dropInfo)
        {
        }
    }
}
