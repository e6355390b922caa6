// Stand-in for GdPicture.NET's GdViewer: a plain WinForms control that shows a page of a GdPicture
// image, scaled by its zoom mode, with page navigation and zoom. The viewer options are kept; the
// context menu's captions are kept, and there is no context menu to show them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace GdPicture
{
    public class GdViewer : UserControl
    {
        public delegate void RotationEventHandler(System.Drawing.RotateFlipType rotation);
        public delegate void PageChangedEventHandler();

        public event RotationEventHandler Rotation;
        public event PageChangedEventHandler PageChanged;

        private int _imageId;
        private int _page = 1;
        private readonly Dictionary<int, string> _menuCaptions = new Dictionary<int, string>();

        public GdViewer() { DoubleBuffered = true; }

        public bool AnimateGIF { get; set; }
        public bool ContinuousViewMode { get; set; }
        public DisplayQuality DisplayQuality { get; set; }
        public bool DisplayQualityAuto { get; set; }
        public ViewerDocumentAlignment DocumentAlignment { get; set; }
        public ViewerDocumentPosition DocumentPosition { get; set; }
        public bool EnableMenu { get; set; }
        public bool EnableMouseWheel { get; set; }
        public bool ForceScrollBars { get; set; }
        public bool ForceTemporaryModeForImage { get; set; }
        public bool ForceTemporaryModeForPDF { get; set; }
        public float Gamma { get; set; } = 1;
        public bool IgnoreDocumentResolution { get; set; }
        public bool KeepDocumentPosition { get; set; }
        public bool LockViewer { get; set; }
        public MouseButton MouseButtonForMouseMode { get; set; }
        public ViewerMouseMode MouseMode { get; set; }
        public ViewerMouseWheelMode MouseWheelMode { get; set; }
        public bool OptimizeDrawingSpeed { get; set; }
        public bool PdfDisplayFormField { get; set; }
        public bool PDFShowDialogForPassword { get; set; }
        public Color RectBorderColor { get; set; }
        public int RectBorderSize { get; set; }
        public bool RectIsEditable { get; set; }
        public bool ScrollBars { get; set; }
        public short ScrollLargeChange { get; set; }
        public short ScrollSmallChange { get; set; }
        public bool SilentMode { get; set; }
        public int ZoomStep { get; set; } = 25;
        public bool ZoomCenterAtMousePosition { get; set; }

        private double _zoom = 1;
        public double Zoom { get => _zoom; set { _zoom = value; Invalidate(); } }

        private ViewerZoomMode _zoomMode = ViewerZoomMode.ZoomMode100;
        public ViewerZoomMode ZoomMode { get => _zoomMode; set { _zoomMode = value; Invalidate(); } }

        public int CurrentPage => _page;

        public void SetItemMenuCaption(int item, string caption) => _menuCaptions[item] = caption;
        public void RemoveItemMenu(int item) => _menuCaptions.Remove(item);

        public GdPictureStatus DisplayFromGdPictureImage(int imageId)
        {
            if (GdPictureImage.Get(imageId) == null) return GdPictureStatus.InvalidParameter;
            _imageId = imageId;
            _page = 1;
            Invalidate();
            return GdPictureStatus.OK;
        }

        // Shows the page and makes it the image's current page.
        public GdPictureStatus DisplayPage(int page)
        {
            var image = GdPictureImage.Get(_imageId);
            if (image == null || page < 1 || page > image.Pages.Count) return GdPictureStatus.InvalidParameter;
            image.CurrentPage = page;
            bool changed = page != _page;
            _page = page;
            Invalidate();
            if (changed) PageChanged?.Invoke();
            return GdPictureStatus.OK;
        }

        public GdPictureStatus DisplayLastPage()
        {
            var image = GdPictureImage.Get(_imageId);
            return image == null ? GdPictureStatus.InvalidParameter : DisplayPage(image.Pages.Count);
        }

        public void CloseDocument() => CloseDocument(false);
        public void CloseDocument(bool forceClose) { _imageId = 0; _page = 1; Invalidate(); }
        public void Clear() => Invalidate();

        public GdPictureStatus ZoomIN() => SetZoom(Zoom * (100 + ZoomStep) / 100);
        public GdPictureStatus ZoomOUT() => SetZoom(Zoom * 100 / (100 + ZoomStep));
        public GdPictureStatus SetZoom100() { ZoomMode = ViewerZoomMode.ZoomMode100; return SetZoom(1); }
        public GdPictureStatus SetZoomFitViewer() { ZoomMode = ViewerZoomMode.ZoomModeFitToViewer; return GdPictureImage.Get(_imageId) == null ? GdPictureStatus.InvalidParameter : GdPictureStatus.OK; }

        private GdPictureStatus SetZoom(double zoom)
        {
            if (GdPictureImage.Get(_imageId) == null) return GdPictureStatus.InvalidParameter;
            _zoomMode = ViewerZoomMode.ZoomModeCustom;
            Zoom = zoom;
            return GdPictureStatus.OK;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var image = GdPictureImage.Get(_imageId);
            if (image == null || image.Pages.Count == 0) return;
            var bitmap = image.Pages[Math.Min(_page, image.Pages.Count) - 1].Bitmap;
            double scale = ZoomMode == ViewerZoomMode.ZoomModeFitToViewer
                ? Math.Min((double)ClientSize.Width / bitmap.Width, (double)ClientSize.Height / bitmap.Height) : Zoom;
            int w = (int)(bitmap.Width * scale), h = (int)(bitmap.Height * scale);
            e.Graphics.DrawImage(bitmap, (ClientSize.Width - w) / 2, (ClientSize.Height - h) / 2, w, h);
        }
    }
}
