// Stand-in for ImageComponents.WPF.ImgScan (commercial, not served): the scan control ImgScan with
// its TWAIN and WIA settings, separation settings, events and enumerations that 033 calls. WPF does
// not run here: a plain control that compiles and keeps its settings; Acquire needs the vendor's
// scanner engine, which is not here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Controls;
using ImageComponents.WPF.ImgScan;
using ImageComponents.WPF.ImgScan.Twain;
using ImageComponents.WPF.ImgScan.WIA;

namespace ImageComponents.WPF.ImgScan
{
    public enum ICImageOutputFormat { UNKNOWN, BMP, GIF, JPG, PNG, TIFF, PDF }
    public enum ICImageCompression { Default, None, LZW, CCITT3, CCITT4, RLE, JPEG, Deflate }
    public enum ICDeviceDriverType { TWAIN, WIA }
    public enum ICImageAcquireMode { Single, Multiple, Barcode, PageCount }
    public enum ICImageBinarizationFilterType { None, Threshold, Adaptive }
    public enum ICImageBarcodeType { Code39, Code128, QRCode, DataMatrix }
    public enum ICImageBarcodeOrientation { Default, Horizontal, Vertical }

    public class ImageSeparationSettings
    {
        public List<ICImageBarcodeType> BarcodeTypes { get; } = new List<ICImageBarcodeType>();
        public List<ICImageBarcodeOrientation> BarcodeOrientations { get; } = new List<ICImageBarcodeOrientation>();
        public string BarcodeSeparationValue { get; set; }
        public int PageCountSeparationValue { get; set; }
        public bool IsBarcodeInFirstPage { get; set; }
        public bool RemoveBarcodePage { get; set; }
    }
}

namespace ImageComponents.WPF.ImgScan.Twain
{
    public enum ICAP_XFERMECH { Native, File, Memory }
    public enum ICAP_IMAGEFILEFORMAT { Tiff, Bmp, Jpeg, Png, Pdf }
    public enum ICAP_ORIENTATION { Portrait, Rot90, Rot180, Landscape }
    public enum ICAP_SUPPORTEDSIZES { None, A4, A5, Letter, Legal }
    public enum ICAP_PIXELTYPE { BW, Gray, RGB }

    public class TwainCapabilities
    {
        public bool? IsFeederEnabled { get; set; }
        public bool? IsAutoFeedEnabled { get; set; }
        public bool? IsAutoDeskewEnabled { get; set; }
    }

    public class ICapabilitiesValues
    {
        public List<ICAP_XFERMECH> XferMechs { get; } = new List<ICAP_XFERMECH>();
        public List<ICAP_IMAGEFILEFORMAT> ImageFileFormats { get; } = new List<ICAP_IMAGEFILEFORMAT>();
        public List<ICAP_ORIENTATION> Orientations { get; } = new List<ICAP_ORIENTATION>();
        public List<ICAP_SUPPORTEDSIZES> PaperSizes { get; } = new List<ICAP_SUPPORTEDSIZES>();
        public List<ICAP_PIXELTYPE> PixelTypes { get; } = new List<ICAP_PIXELTYPE>();
        public List<float> XResolutions { get; } = new List<float>();
        public List<float> YResolutions { get; } = new List<float>();
    }

    public class TwainICapabilities
    {
        public ICapabilitiesValues ICapabilitiesValues { get; } = new ICapabilitiesValues();
        public ICAP_SUPPORTEDSIZES? PaperSizeValue { get; set; }
        public ICAP_PIXELTYPE? PixelTypeValue { get; set; }
        public float? XResolutionValue { get; set; }
        public float? YResolutionValue { get; set; }
        public bool? IsAutoBrightEnabled { get; set; }
    }

    public class TwainSettings
    {
        public TwainCapabilities TwainCapabilities { get; } = new TwainCapabilities();
        public TwainICapabilities TwainICapabilities { get; } = new TwainICapabilities();
    }
}

namespace ImageComponents.WPF.ImgScan.WIA
{
    public enum DocumentHandlingSelect { Flatbed, Feeder, Duplex }
    public enum CurrentIntent { None, Color, Grayscale, Text }
    public enum ImageFormat { Bmp, Tiff, Jpeg, Png }
    public enum PageSize { A4, Letter, Custom }
    public enum OrientationAndRotation { Portrait, Landscape, Rot180, Rot270 }
    public enum AutoDeskew { Disabled, Enabled }

    public class WIADeviceSettings
    {
        public List<DocumentHandlingSelect> DocumentHandlingCapabilities { get; set; }
        public List<int> HorizontalResolutions { get; set; }
    }

    public class WIAImageSettings
    {
        public DocumentHandlingSelect DocumentHandlingSelect { get; set; }
        public CurrentIntent CurrentIntent { get; set; }
        public List<CurrentIntent> CurrentIntents { get; set; }
        public PageSize? PageSize { get; set; }
        public int HorizontalResolution { get; set; }
        public int VerticalResolution { get; set; }
        public AutoDeskew? AutoDeskew { get; set; }
    }

    public class WiaSettings
    {
        public WIADeviceSettings WIADeviceSettings { get; } = new WIADeviceSettings();
        public WIAImageSettings WIAImageSettings { get; } = new WIAImageSettings();
    }
}

namespace ImageComponents.WPF.Imaging
{
    public class ImgScan : Control
    {
        public class ScanStartedEventArgs : EventArgs { }
        public class ScanEventArgs : EventArgs { }

        public delegate void ScanStartedEventHandler(object sender, ScanStartedEventArgs e);
        public delegate void ScanEventHandler(object sender, ScanEventArgs e);

        /// <summary>
        /// None of these events is raised in this stub, because Acquire throws before any scan can
        /// start.
        /// </summary>
        public event ErrorOccurredEventHandler ErrorOccurred;
        public event ScanStartedEventHandler ScanStarted, ScanPageStarted;
        public event ScanEventHandler ScanFinished, ScanPageFinished;

        public ImgEdit ImgEditComponent { get; set; }
        public string ActiveSourceName { get; set; }
        public ICDeviceDriverType DeviceDriverType { get; set; }
        public bool EnableMessageLoop { get; set; }
        public ICImageAcquireMode ImageAcquireMode { get; set; }
        public ICImageBinarizationFilterType ImageBinarizationFilter { get; set; }
        public string ImageFileDirectory { get; set; }
        public int InsertAtPosition { get; set; }
        public bool RemoveBlankPages { get; set; }
        public string SaveFileNamePrefix { get; set; }
        public ICImageOutputFormat SaveImageFormat { get; set; }
        public ICImageCompression SaveImageCompression { get; set; }
        public bool ShowScannerUI { get; set; }
        public ImageSeparationSettings ImageSeparationSettings { get; } = new ImageSeparationSettings();
        public TwainSettings GetTwainSettings { get; } = new TwainSettings();
        public TwainSettings SetTwainSettings => GetTwainSettings;
        public WiaSettings GetWiaSettings { get; } = new WiaSettings();
        public WiaSettings SetWiaSettings => GetWiaSettings;

        // The sources that the vendor's engine finds: none, as the engine is not here.
        public IEnumerable GetScannerSources() => new string[0];
        /// <summary>
        /// Always throws NotSupportedException in this stub and reads none of the settings above,
        /// while the vendor's control runs the scan with them.
        /// </summary>
        public void Acquire() => throw new NotSupportedException("ImageComponents.WPF is not part of this build.");
    }
}
