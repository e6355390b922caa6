// Stand-in for ImageComponents.WPF.ImgEdit (commercial, not served): the image editor control
// ImgEdit with the members, events and enumerations that 033 calls. WPF does not run here: a plain
// control that compiles; it keeps its settings and does no image work.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using ImageComponents.WPF.ImgEdit;

namespace ImageComponents.WPF.ImgEdit
{
    public enum ICImageOutputFormat { UNKNOWN, BMP, GIF, JPG, PNG, TIFF, PDF, Tiff = TIFF, Pdf = PDF }
    public enum ICImageCompression { Default, None, LZW, CCITT3, CCITT4, RLE, JPEG, Deflate }
    public enum ICImageSavePageOptions { Default, All, AllPages = All, Current, Range }
    public enum ICPNGImageFlags { Default, Interlaced, NotInterlaced }
    public enum ICImageOCRLanguages { English, German, French }
    public enum ICImageOCRType { Default, Fast, Accurate }
    public enum ICImageOCRPageType { Automatic, ICImageOCRAllPages, CurrentPage }
    public enum ICImagePrintOptions { FitBestSize, ActualSize }
    public enum ICImagePrintOrientation { UseDefault, Portrait, Landscape }
    public enum ICSelectionType { None, Pan, Rectangle, Zoom }

    public class ICImageWordList : System.Collections.Generic.List<string>
    {
        public string ImageFormatedText { get; set; }
    }
}

namespace ImageComponents.WPF.Imaging
{
    public class ImageSavedOutputEventArgs : EventArgs
    {
        public string FilePath { get; set; }
    }

    public class ImageProperties
    {
        public string ImageFileName { get; set; }
        public ICImageOutputFormat ImageFormat { get; set; }
    }

    public class PageProperties
    {
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public class PageMetadata
    {
        public string EquipmentModel { get; set; } = string.Empty;
        public DateTime DateTimeDigitized { get; set; }
        public string SoftwareUsed { get; set; }
        public string DocumentName { get; set; }
    }

    public delegate void ErrorOccurredEventHandler(object sender, string ControlName, string MethodName, string ErrorMessage);
    public delegate void ImageEventHandler(object sender);
    public delegate void ImageSavedEventHandler(object sender, ImageSavedOutputEventArgs e);
    public delegate void PageEventHandler(object sender, int PagePosition);
    public delegate void OCRCompletedEventHandler(object sender, int PagePosition, ICImageWordList Result);
    public delegate void TextSearchCompletedEventHandler(object sender, int PagePosition, ICImageWordList Result, bool SearchFinished);
    public delegate void SelectionMouseMoveEventHandler(object sender, Point Position);
    public delegate void WorkingProgressEventHandler(object sender, int Total, int Value);

    public class ImgEdit : Control
    {
        /// <summary>
        /// None of these events is raised anywhere in this stub, while the vendor's control raises
        /// them as it works on its images.
        /// </summary>
        public event ErrorOccurredEventHandler ErrorOccurred;
        public event ImageEventHandler ImageLoaded, ImageChanged, ImageClosed, WorkingStarted, WorkingFinished;
        public event ImageSavedEventHandler ImageSaved;
        public event PageEventHandler PageDisplayed, PageChanged;
        public event OCRCompletedEventHandler OCRCompleted;
        public event TextSearchCompletedEventHandler TextSearchCompleted;
        public event SelectionMouseMoveEventHandler SelectionMouseMove;
        public event WorkingProgressEventHandler WorkingProgress;

        public string ImageFilePath { get; set; }
        public ImageProperties ImageFileProperties { get; } = new ImageProperties();
        public PageProperties ImagePageProperties { get; } = new PageProperties();
        public PageMetadata ImagePageMetadata { get; set; }
        public bool EnableAsynchronousWork { get; set; }
        public ICSelectionType EnableSelectionType { get; set; }
        public int Page { get; set; }
        /// <summary>
        /// Stays 0 in this stub, because nothing here loads pages and Close sets it back to 0.
        /// </summary>
        public int PageCount { get; private set; }
        public int SelectedPage { get; set; }
        public ICImageOutputFormat SaveImageFormat { get; set; }
        public ICImageCompression SaveImageCompression { get; set; }
        public ICImageSavePageOptions SavePageOptions { get; set; }
        public int SaveJPGQuality { get; set; }
        public List<int> SavePageRange { get; set; }
        public bool SavePDFAsSearchable { get; set; }
        public bool SavePDFAsPDFA { get; set; }
        public ICPNGImageFlags SavePNGFlags { get; set; }
        public string OCRLanguagesPath { get; set; }
        public ICImageOCRLanguages ImageOCRLanguage { get; set; }
        public ICImageOCRType ImageOCRType { get; set; }
        public ICImageOCRPageType ImageOCRPageType { get; set; }
        public bool OCRAutoOrientation { get; set; }
        public bool OCRNumericOnly { get; set; }
        public string OCRBlackList { get; set; }
        public string OCRWhiteList { get; set; }
        public ICImagePrintOptions ImagePrintFitOptions { get; set; }
        public ICImagePrintOrientation ImagePrintOrientation { get; set; }
        public bool ShowPrinterSettings { get; set; }
        public bool PrintWithAnnotations { get; set; }

        // The editor's work needs its imaging engine, which is not here.
        private static NotSupportedException NoEngine() => new NotSupportedException("ImageComponents.WPF is not part of this build.");

        /// <summary>
        /// Every method from here to SaveImageAs except Close throws NotSupportedException in this
        /// stub, while the vendor's control does this work on the loaded image.
        /// </summary>
        public void Display() => throw NoEngine();
        /// <summary>
        /// In this stub Close only clears PageCount and ImageFilePath.
        /// </summary>
        public void Close() { PageCount = 0; ImageFilePath = null; }
        public void DeletePage(int page) => throw NoEngine();
        public void DeskewImage() => throw NoEngine();
        public void FilterDespeckle() => throw NoEngine();
        public void Flip() => throw NoEngine();
        public void Mirror() => throw NoEngine();
        public void RotateLeft() => throw NoEngine();
        public void RotateRight() => throw NoEngine();
        public void MoreZoom() => throw NoEngine();
        public void LessZoom() => throw NoEngine();
        public void MovePage(int from, int to) => throw NoEngine();
        public void NextPage() => throw NoEngine();
        public void PreviousPage() => throw NoEngine();
        public void Undo() => throw NoEngine();
        public void Redo() => throw NoEngine();
        public void OCRImage() => throw NoEngine();
        public void Print() => throw NoEngine();
        public void SaveImage() => throw NoEngine();
        public void SaveImageAs(string filePath) => throw NoEngine();
    }
}
