// Stand-in for the enumerations of the GdPicture.NET SDK that the project uses: statuses, TIFF
// compressions, TWAIN states and pixel types, fonts, the OCR dictionary, rotations and the viewer's
// display options. Member names as the callers spell them.
namespace GdPicture
{
    public enum GdPictureStatus
    {
        OK = 0,
        GenericError = 1,
        InvalidParameter = 2,
        OutOfMemory = 3,
        FileNotFound = 10,
        UnknownImageFormat = 13,
        Aborted = 9,
        TwainError = 20,
        OCRError = 30,
        PDFError = 40
    }

    public enum TiffCompression
    {
        TiffCompressionAUTO = -1,
        TiffCompressionNONE = 1,
        TiffCompressionCCITTRLE = 2,
        TiffCompressionCCITT3 = 3,
        TiffCompressionCCITT4 = 4,
        TiffCompressionLZW = 5,
        TiffCompressionOJPEG = 6,
        TiffCompressionJPEG = 7,
        TiffCompressionNEXT = 32766,
        TiffCompressionCCITTRLEW = 32771,
        TiffCompressionPACKBITS = 32773,
        TiffCompressionTHUNDERSCAN = 32809,
        TiffCompressionADOBE_DEFLATE = 8,
        TiffCompressionRLE = 32772
    }

    // The TWAIN states 1..7 of the TWAIN specification.
    public enum TwainStatus
    {
        TWAIN_PRESESSION = 1,
        TWAIN_SM_LOADED = 2,
        TWAIN_SM_OPEN = 3,
        TWAIN_SOURCE_OPEN = 4,
        TWAIN_SOURCE_ENABLED = 5,
        TWAIN_TRANSFER_READY = 6,
        TWAIN_TRANSFERRING = 7
    }

    /// <summary>
    /// TWAIN also defines condition codes that are left out here, such as TWCC_LOWMEMORY = 2 and
    /// TWCC_BADCAP = 6. A value cast from such a code is an unnamed member of this enumeration.
    /// </summary>
    public enum TwainConditionCode
    {
        TWCC_SUCCESS = 0,
        TWCC_BUMMER = 1,
        TWCC_NODS = 3,
        TWCC_SEQERROR = 11,
        TWCC_PAPERJAM = 20,
        TWCC_CHECKDEVICEONLINE = 23
    }

    /// <summary>
    /// TWAIN also defines TWRC_CHECKSTATUS = 2 and TWRC_DSEVENT = 4, which have no member here.
    /// </summary>
    public enum TwainResultCode
    {
        TWRC_SUCCESS = 0,
        TWRC_FAILURE = 1,
        TWRC_CANCEL = 3,
        TWRC_XFERDONE = 6,
        TWRC_NOTDSEVENT = 5
    }

    public enum TwainPixelType
    {
        TWPT_BW = 0,
        TWPT_GRAY = 1,
        TWPT_RGB = 2
    }

    public enum FontStyle
    {
        FontStyleRegular = 0,
        FontStyleBold = 1,
        FontStyleItalic = 2,
        FontStyleUnderline = 4,
        FontStyleStrikeout = 8
    }

    public enum TesseractDictionary
    {
        TesseractDictionaryEnglish = 0,
        TesseractDictionaryGerman = 1,
        TesseractDictionaryFrench = 2
    }

    // GdPicture's own rotation enumeration; the same values as System.Drawing.RotateFlipType.
    public enum RotateFlipType
    {
        RotateNoneFlipNone = 0,
        Rotate90FlipNone = 1,
        Rotate180FlipNone = 2,
        Rotate270FlipNone = 3,
        RotateNoneFlipX = 4,
        Rotate90FlipX = 5,
        Rotate180FlipX = 6,
        Rotate270FlipX = 7
    }

    public enum ViewerZoomMode { ZoomMode100 = 1, ZoomModeFitToViewer = 2, ZoomModeWidthViewer = 3, ZoomModeHeightViewer = 4, ZoomModeCustom = 5 }
    public enum DisplayQuality { DisplayQualityAutomatic = 0, DisplayQualityLow = 1, DisplayQualityBilinear = 2, DisplayQualityHighQualityBicubic = 3 }
    public enum ViewerDocumentAlignment { DocumentAlignmentCenter = 0, DocumentAlignmentTopLeft = 1 }
    public enum ViewerDocumentPosition { DocumentPositionMiddleCenter = 0, DocumentPositionTopLeft = 1 }
    public enum MouseButton { MouseButtonLeft = 0, MouseButtonRight = 1, MouseButtonMiddle = 2 }
    public enum ViewerMouseMode { MouseModeDefault = 0, MouseModePan = 1, MouseModeAreaSelection = 2, MouseModeAreaZooming = 3 }
    public enum ViewerMouseWheelMode { MouseWheelModeZoom = 0, MouseWheelModeVerticalScroll = 1 }
}
