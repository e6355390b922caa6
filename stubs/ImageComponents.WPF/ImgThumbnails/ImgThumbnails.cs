// Stand-in for ImageComponents.WPF.ImgThumbnails (commercial, not served): the thumbnail strip of an
// ImgEdit with the members and events that 033 calls; a plain WPF control that compiles.
using System.Collections.Generic;
using System.Windows.Controls;

namespace ImageComponents.WPF.Imaging
{
    public class ThumbnailObject
    {
        public int ThumbnailIndex { get; set; }
    }

    public delegate void ThumbnailDragFinishedEventHandler(object sender, ThumbnailObject DragImageThumbnail, ThumbnailObject DropImageThumbnail);
    public delegate void ThumbnailSelectedEventHandler(object sender, ThumbnailObject ImageThumbnail);

    public class ImgThumbnails : Control
    {
        public event ErrorOccurredEventHandler ErrorOccurred;
        public event ThumbnailDragFinishedEventHandler ThumbnailDragFinished;
        public event ThumbnailSelectedEventHandler ThumbnailSelected;

        public ImgEdit ImgEditComponent { get; set; }
        public bool LoadOnCollectionChanged { get; set; }
        public List<int> SelectedThumbnails { get; } = new List<int>();

        public void ImgThumbnailsReload(bool reload) { }
        public void ImgThumbnailsRefresh(int page) { }
    }
}
