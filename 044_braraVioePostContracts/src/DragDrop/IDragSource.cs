using System.Collections;
using System.Windows;

namespace braraVio.ePost.Contracts.DragDrop
{
    /// <summary>
    /// A view model that items can be dragged from: it fills the drag's data and effects when a
    /// drag starts and hears when its items were dropped.
    /// </summary>
    public interface IDragSource
    {
        void StartDrag(IDragInfo dragInfo);

        void Dropped(IDropInfo dropInfo);
    }

    /// <summary>
    /// A view model that items can be dropped on.
    /// </summary>
    public interface IDropTarget
    {
        void DragOver(IDropInfo dropInfo);

        void Drop(IDropInfo dropInfo);
    }

    /// <summary>
    /// The drag that is starting: the dragged items, the data handed to the drop and the allowed
    /// effects.
    /// </summary>
    public interface IDragInfo
    {
        IEnumerable SourceItems { get; }

        object Data { get; set; }

        DragDropEffects Effects { get; set; }
    }

    /// <summary>
    /// The drop that is under way.
    /// </summary>
    public interface IDropInfo
    {
    }
}
