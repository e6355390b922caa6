// Stand-in for GdPicture.NET's TWAIN acquisition. The scanner is a device: one source whose name is
// the name of the folder that the environment setting GDPICTURE_TWAIN_SOURCE names, whose feeder
// holds the image files of that folder (sorted by name) and hands each over once as a scanned page
// until the source manager is closed. Pixel type, bit depth and resolution are applied to the pages;
// the other capabilities are kept. No setting, no folder: no source.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GdPicture
{
    public partial class GdPictureImaging
    {
        public const string TwainSourceSetting = "GDPICTURE_TWAIN_SOURCE";

        private static readonly string[] ImageExtensions = { ".tif", ".tiff", ".png", ".jpg", ".jpeg", ".bmp", ".gif" };
        private TwainStatus _twainState = TwainStatus.TWAIN_PRESESSION;
        private TwainConditionCode _twainCondition = TwainConditionCode.TWCC_SUCCESS;
        private TwainResultCode _twainResult = TwainResultCode.TWRC_SUCCESS;
        private readonly HashSet<string> _fed = new HashSet<string>(StringComparer.Ordinal);
        private string _twainLog;
        private TwainPixelType _pixelType = TwainPixelType.TWPT_RGB;
        private float _resolution = 200;
        private int _xferCount = -1, _transferred;
        private bool _hideUI, _indicators, _autoSize, _borderDetection, _autoBrightness, _duplex, _autoFeed, _autoScan;
        private int _bitDepth = 24;
        private double _contrast;

        private static DirectoryInfo SourceFolder
        {
            get
            {
                var path = Environment.GetEnvironmentVariable(TwainSourceSetting);
                return string.IsNullOrEmpty(path) || !Directory.Exists(path) ? null : new DirectoryInfo(path);
            }
        }

        private List<string> Unfed => SourceFolder?.GetFiles().Where(f => ImageExtensions.Contains(f.Extension.ToLowerInvariant()))
            .Select(f => f.FullName).Where(f => !_fed.Contains(f)).OrderBy(f => f, StringComparer.Ordinal).ToList() ?? new List<string>();

        private bool Twain(bool ok, TwainConditionCode failure)
        {
            _twainCondition = ok ? TwainConditionCode.TWCC_SUCCESS : failure;
            _twainResult = ok ? TwainResultCode.TWRC_SUCCESS : TwainResultCode.TWRC_FAILURE;
            Stat(ok ? GdPictureStatus.OK : GdPictureStatus.TwainError);
            Log((ok ? "ok" : "failed: " + failure) + " in state " + _twainState);
            return ok;
        }

        private void Log(string line)
        {
            if (_twainLog != null) File.AppendAllText(_twainLog, DateTime.Now.ToString("s") + " " + line + Environment.NewLine);
        }

        public GdPictureStatus TwainLogStart(string logFile)
        {
            _twainLog = logFile;
            Log("TWAIN log started");
            return Stat(GdPictureStatus.OK);
        }

        public TwainStatus TwainGetState() => _twainState;
        public TwainConditionCode TwainGetLastConditionCode() => _twainCondition;
        public TwainResultCode TwainGetLastResultCode() => _twainResult;

        public string TwainGetDefaultSourceName(IntPtr hwnd) => SourceFolder?.Name ?? "";
        public string TwainGetCurrentSourceName(IntPtr hwnd) => _twainState >= TwainStatus.TWAIN_SOURCE_OPEN ? SourceFolder?.Name ?? "" : "";

        // There is one source, so selecting one selects it, when it is there.
        public bool TwainSelectSource(IntPtr hwnd)
        {
            // This stub shows no dialog and opens the folder source at once, while GdPicture shows
            // the TWAIN dialog for choosing a source.
            if (SourceFolder == null) return Twain(false, TwainConditionCode.TWCC_NODS);
            _twainState = TwainStatus.TWAIN_SOURCE_OPEN;
            return Twain(true, 0);
        }

        public bool TwainOpenDefaultSource(IntPtr hwnd) => TwainOpenSource(hwnd, TwainGetDefaultSourceName(hwnd));

        public bool TwainOpenSource(IntPtr hwnd, string sourceName)
        {
            var folder = SourceFolder;
            if (folder == null || !string.Equals(folder.Name, sourceName, StringComparison.OrdinalIgnoreCase))
                return Twain(false, TwainConditionCode.TWCC_NODS);
            _twainState = TwainStatus.TWAIN_SOURCE_OPEN;
            _transferred = 0;
            return Twain(true, 0);
        }

        public bool TwainIsDeviceOnline() => _twainState >= TwainStatus.TWAIN_SOURCE_OPEN && SourceFolder != null;
        /// <summary>
        /// Always true in this stub, whatever the folder holds, while GdPicture asks the open
        /// source whether it has a feeder.
        /// </summary>
        public bool TwainHasFeeder() => true;
        public bool TwainIsFeederLoaded() => Unfed.Count > 0;

        // Feeds the next page: a new image, or 0 when the feeder is empty or no source is open.
        public int TwainAcquireToGdPictureImage(IntPtr hwnd)
        {
            if (_twainState < TwainStatus.TWAIN_SOURCE_OPEN) { Twain(false, TwainConditionCode.TWCC_SEQERROR); return 0; }
            var next = Unfed.FirstOrDefault();
            if (next == null) { _twainState = TwainStatus.TWAIN_SOURCE_OPEN; Twain(false, TwainConditionCode.TWCC_PAPERJAM); return 0; }
            _twainState = TwainStatus.TWAIN_TRANSFERRING;
            _fed.Add(next);
            var pages = next.EndsWith(".tif", StringComparison.OrdinalIgnoreCase) || next.EndsWith(".tiff", StringComparison.OrdinalIgnoreCase)
                ? TiffFile.Read(next) : null;
            int imageId = pages != null ? AddPage(pages[0]) : CreateGdPictureImageFromFile(next);
            if (imageId == 0) { _twainState = TwainStatus.TWAIN_SOURCE_OPEN; Twain(false, TwainConditionCode.TWCC_BUMMER); return 0; }
            var page = GdPictureImage.Get(imageId).Current;
            page.Resolution = _resolution;
            if (_pixelType == TwainPixelType.TWPT_BW) ConvertTo1Bpp(imageId);
            else if (_pixelType == TwainPixelType.TWPT_GRAY) ConvertTo8BppGrayScale(imageId);
            _transferred++;
            _twainState = (_xferCount < 0 || _transferred < _xferCount) && TwainIsFeederLoaded() ? TwainStatus.TWAIN_TRANSFER_READY : TwainStatus.TWAIN_SOURCE_OPEN;
            Twain(true, 0);
            Log("page " + next + " acquired as image " + imageId);
            return imageId;
        }

        private static int AddPage(GdPicturePage page)
        {
            var image = new GdPictureImage();
            image.Pages.Add(page);
            return GdPictureImage.Add(image);
        }

        public bool TwainCloseSource()
        {
            if (_twainState > TwainStatus.TWAIN_SM_OPEN) _twainState = TwainStatus.TWAIN_SM_OPEN;
            return Twain(true, 0);
        }

        // Closing the source manager ends the session: the feeder is filled again with the folder's pages.
        public bool TwainCloseSourceManager(IntPtr hwnd)
        {
            _twainState = TwainStatus.TWAIN_PRESESSION;
            _fed.Clear();
            return Twain(true, 0);
        }

        /// <summary>
        /// Each of these setters stores its value and reports success in any state.
        /// TwainAcquireToGdPictureImage reads back only resolution, pixel type and transfer count,
        /// and nothing reads the others, including bit depth. GdPicture instead sets each one as a
        /// capability on the open source, and it fails where that source does not support it.
        /// </summary>
        public bool TwainSetHideUI(bool hide) { _hideUI = hide; return Twain(true, 0); }
        public bool TwainSetIndicators(bool show) { _indicators = show; return Twain(true, 0); }
        public bool TwainSetAutoSize(bool autoSize) { _autoSize = autoSize; return Twain(true, 0); }
        public bool TwainSetAutomaticBorderDetection(bool detect) { _borderDetection = detect; return Twain(true, 0); }
        public bool TwainSetAutoBrightness(bool autoBrightness) { _autoBrightness = autoBrightness; return Twain(true, 0); }
        public bool TwainSetContrast(double contrast) { _contrast = contrast; return Twain(true, 0); }
        public bool TwainEnableDuplex(bool duplex) { _duplex = duplex; return Twain(true, 0); }
        public bool TwainSetAutoFeed(bool autoFeed) { _autoFeed = autoFeed; return Twain(true, 0); }
        public bool TwainSetAutoScan(bool autoScan) { _autoScan = autoScan; return Twain(true, 0); }
        public bool TwainSetResolution(float resolution) { _resolution = resolution; return Twain(true, 0); }
        public bool TwainSetXferCount(int count) { _xferCount = count; return Twain(true, 0); }
        public bool TwainSetPixelType(TwainPixelType pixelType) { _pixelType = pixelType; return Twain(true, 0); }
        public bool TwainSetBitDepth(int bitDepth) { _bitDepth = bitDepth; return Twain(true, 0); }

        // The folder device has no automatic rotation.
        public bool TwainIsAutomaticRotationAvailable() => false;
        public bool TwainIsAutomaticRotationEnabled() => false;
    }
}
