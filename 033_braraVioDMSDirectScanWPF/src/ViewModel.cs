/*
 * Acts as the data context of the main scanning window: it wires the window's scan, edit,
 * thumbnail and annotation controls together, exposes one command object per window action, and
 * publishes image, page, scanner-capability and progress values through property change
 * notification. Control flow is mostly event driven: the editor's load, change, page and close
 * events call RefreshImgEditProperties, and its working-started, progress and finished events
 * drive the progress bar and the UI lock flag. Before a scan, SetSelectedICScanUserProperties and
 * SetSelectedICEditUserProperties copy the stored user settings onto the scan and edit controls.
 * The TWAIN and WIA update methods then reconcile those settings with what the selected device
 * reports, using -1 to mark a value that is unset or unsupported. Scanned files go to a fixed
 * folder under the user's temp path, which is created or emptied at construction and again when
 * the main window closes.
 */
using braraVio.DMS_DirectScanWPF.Commands;
using braraVio.DMS_DirectScanWPF.Enums;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using braraVio.DMS_DirectScanWPF.Properties;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using ImageComponents.WPF.Imaging.Annotations.Objects;
using ImageComponents.WPF.ImgScan.Twain;
using ImageComponents.WPF.ImgEdit;
using ImageComponents.WPF.Imaging;
using ImageComponents.WPF.ImgScan.WIA;
using ImageComponents.WPF.ImgScan;
using System.Windows.Controls;
using Forms = System.Windows.Forms;
using Form = System.Windows.Forms;
using Application = System.Windows.Application;
using System.Globalization;
using System.Threading;

namespace braraVio.DMS_DirectScanWPF
{
    /// <summary>
    /// Represents the application UI
    /// </summary>
    public class ViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Global UI commands
        /// </summary>
        private ScanFromSource _scanFromSource;
        /// <summary>
        /// One command field per window action; each is created in the constructor with a reference
        /// back to this view model, and the public properties below hand them to the view.
        /// </summary>
        private ICommand _openScannerSettings, _openLocalFile, _saveImage, _saveImageAs, _saveToBraravio, _oCRImage, _closeImage, _undoEdit;
        private ICommand _redoEdit, _rotateImageLeft, _rotateImageRight, _flipImage, _mirrorImage, _deletePage, _printImage;
        private ICommand _deskewImage, _despeckleImage, _showInfo, _nextPage, _previousPage, _showImageProps;
        private ICommand _scanFromSourceAndSaveToBraravio;

        /// <summary>
        /// Dialog outcomes are kept as plain fields behind plain properties with no change
        /// notification, so a binding would not see changes to them.
        /// </summary>
        private DialogButtonResultEnum _scanFromSourceDialogResult, _saveImageAsDialogResult, _saveToDiscOrBraravioDialogResult;
        List<string> _scannerSources;

        /// <summary>
        /// Capability lists for a TWAIN source; UpdateDeviceTWAINSettings fills the paper size,
        /// pixel type and X resolution lists from what the device reports, and each property setter
        /// raises a notification so bound lists refresh.
        /// </summary>
        List<ICAP_XFERMECH> _srcCapImageXferMechs;
        List<ICAP_IMAGEFILEFORMAT> _srcCapImageFileFormats;
        List<ICAP_ORIENTATION> _srcCapPaperOrientations;
        List<ICAP_SUPPORTEDSIZES> _srcCapPaperSizes;
        List<ICAP_PIXELTYPE> _srcCapPixelTypes;
        List<float> _srcCapXResolutions;
        List<float> _srcCapYResolutions;
        string[] _scrCapDuplexTypes;
        string[] _srcCapRemoveBlankPages;
        int? _srcCapBrightness;
        int? _srcCapContrast;

        /// <summary>
        /// Same role for WIA devices, filled by UpdateDeviceWIASettings; the resolution list is
        /// exposed through the property SrcCapWIAResolutionperty.
        /// </summary>
        List<DocumentHandlingSelect> _srcCapWIAHandlingSelect;
        List<CurrentIntent> _srcCapWIACurrentIntent;
        List<ImageFormat> _srcCapWIAImageFormat;
        List<PageSize> _srcCapWIAPageSize;
        List<OrientationAndRotation> _srcCapWIAOrientation;
        int _srcCapWIABrightness;
        int _srcCapWIAContrast;
        List<int> _srcCapWIAResolution;
        List<AutoDeskew> _srcCapWIAAutoDeskew;

        /// <summary>
        /// Caches for the controls looked up on the main window; the public getters overwrite them
        /// on every read, so each field holds whatever the last lookup returned.
        /// </summary>
        private ImgScan _iCImgScan;
        private ImgEdit _iCImgEdit;
        private ImgThumbnails _iCImgThumbnails;
        private ImgAnnotations _iCImgAnnotations;

        string _oCRResultText;
        ImageProperties _imageProperties;
        PageProperties _imagePageProperties;
        PageMetadata _imagePageMetaData;

        private Window _appWindow;
        private string _userTmpPath;
        private string _userTmpOrigFileName;
        private string _userTmpTransFileName;
        private string _userTmpFolderName;

        /// <summary>
        /// Values describing the host application and the record a scan belongs to; besides being
        /// stored, OrgApplication is queried when a scan job finishes.
        /// </summary>
        private braraVio.Interop.Data.Application _orgApplication;
        private Field _orgDocumentField;
        private string _initialOrgRecordOID;
        private string _orgFullPathToTemplate;
        private string _saveToOrgFilePath;
        /// <summary>
        /// Progress bar limits and value are held as strings; WorkingProgress writes them with
        /// int.ToString and WorkingFinished resets all three to "0".
        /// </summary>
        string _progBarMaximum;
        string _progBarValue;
        bool _progBarIndeterminate;
        string _progBarMinimum;
        string _progBarStatusText;
        /// <summary>
        /// True while the editor reports running work: set in WorkingStarted, cleared in
        /// WorkingFinished, which also runs after a component error.
        /// </summary>
        private bool _lockAllUiElementsDuringThreadExecution;
        Visibility _progBarStatusTextVisibility;
        private bool _iCThumbnailsIsEnabled;
        private string _actualProcessDescription;
        private bool _afterScanActionReady;
        /// <summary>
        /// Backing fields for the page display; the getters below recompute them from the editor on
        /// each read, so the setters matter only for raising notification.
        /// </summary>
        private int _selectedPage;
        private int _pageCount;
        private Visibility _pageInformationTxtBlockVisibility;

        /// <summary>
        /// Class Constructor
        /// </summary>
        /// <param name="appWindow">Interface to application main window</param>
        public ViewModel(Window appWindow)
        {

            // The German culture is set on the current thread before anything else, so later
            // number conversions on this thread use its formats, such as a comma as decimal
            // separator; the float settings round trip in UpdateDeviceTWAINSettings relies on
            // formatting and parsing under this same culture.
            CultureInfo ci = new CultureInfo("de-DE");
            System.Threading.Thread.CurrentThread.CurrentCulture = ci;
            System.Threading.Thread.CurrentThread.CurrentUICulture = ci;
            // Assign window object to use application commands
            AppWindow = appWindow;

            // Both window events are hooked on the application's main window, not on the appWindow
            // argument; Closing empties the temporary scan folder on exit.
            Application.Current.MainWindow.Closing += MainWindow_Closing;
            Application.Current.MainWindow.Closed += MainWindow_Closed;

            // Associate ImgEditControl and ImgScanControl controls
            ICImgScan.ImgEditComponent = ICImgEdit;
            // The scan, thumbnail and annotation controls all point at the same editor, so scanned
            // pages, thumbnails and stamps act on one document; this link is made before any scan,
            // thumbnail or stamp call in this class.
            ICImgThumbnails.ImgEditComponent = ICImgEdit;
            ICImgAnnotations.ImgEditComponent = ICImgEdit;

            // Register for Error events
            ICImgScan.ErrorOccurred += Components_ErrorOccurred;
            // The annotations control is not registered here, so its errors do not reach
            // Components_ErrorOccurred.
            ICImgEdit.ErrorOccurred += Components_ErrorOccurred;
            ICImgThumbnails.ErrorOccurred += Components_ErrorOccurred;

            // Register for ImgEdit events
            ICImgEdit.PageDisplayed += ICImgEdit_PageDisplayed;
            ICImgEdit.PageChanged += ICImgEdit_PageChanged;
            ICImgEdit.OCRCompleted += ICImgEdit_OCRCompleted;
            ICImgEdit.TextSearchCompleted += ICImgEdit_TextSearchCompleted;
            ICImgEdit.PreviewMouseWheel += ICImgEdit_MouseWheel;
            ICImgEdit.SelectionMouseMove += ICImgEdit_SelectionMouseMove;
            ICImgEdit.ImageLoaded += ICImgEdit_ImageLoaded;
            ICImgEdit.ImageChanged += ICImgEdit_ImageChanged;
            ICImgEdit.ImageSaved += ICImgEdit_ImageSaved;
            ICImgEdit.ImageClosed += ICImgEdit_ImageClosed;
            // These three handlers drive the progress bar and the UI lock while the editor runs
            // work, which is set to run asynchronously just below.
            ICImgEdit.WorkingStarted += ICImgEdit_WorkingStarted;
            ICImgEdit.WorkingProgress += ICImgEdit_WorkingProgress;
            ICImgEdit.WorkingFinished += ICImgEdit_WorkingFinished;
            ICImgEdit.EnableAsynchronousWork = true;

            // Register for ImgScan events
            ICImgScan.ScanStarted += ICImgScan_ScanStarted;
            ICImgScan.ScanFinished += ICImgScan_ScanFinished;
            ICImgScan.ScanPageStarted += ICImgScan_ScanPageStarted;
            ICImgScan.ScanPageFinished += ICImgScan_ScanPageFinished;

            // Register for ImgThumbnails events
            ICImgThumbnails.ThumbnailDragFinished += ICImgThumbnails_ThumbnailDragFinished;
            ICImgThumbnails.ThumbnailSelected += ICImgThumbnails_ThumbnailSelected;
            ICImgThumbnails.LoadOnCollectionChanged = true;

            // Instantiate UI commands
            ScanFromSource = new ScanFromSource(this);
            // Each command receives this instance, so commands act through the view model's
            // controls and properties.
            OpenScannerSettings = new OpenScannerSettings(this);
            OpenLocalFile = new OpenLocalFile(this);
            SaveImage = new SaveImage(this);
            SaveImageAs = new SaveImageAs(this);
            SaveToBraravio = new SaveToBraravio(this);
            OCRImage = new OCRImage(this);
            CloseImage = new CloseImage(this);
            UndoEdit = new UndoEdit(this);
            RedoEdit = new RedoEdit(this);
            RotateImageLeft = new RotateImageLeft(this);
            RotateImageRight = new RotateImageRight(this);
            MirrorImage = new MirrorImage(this);
            FlipImage = new FlipImage(this);
            DeletePage = new DeletePage(this);
            PrintImage = new PrintImage(this);
            DeskewImage = new DeskewImage(this);
            DespeckleImage = new DespeckleImage(this);
            ShowInfo = new ShowInfo(this);
            NextPage = new NextPage(this);
            PreviousPage = new PreviousPage(this);
            ShowImageProps = new ShowImageProps(this);
            ScanFromSourceAndSaveToBraravio = new ScanFromSourceAndSaveToBraravio(this);

            // Start unlocked with an idle progress bar: minimum, maximum and value all "0", status
            // text hidden.
            LockAllUiElementsDuringThreadExecution = false;

            ProgBarIndeterminate = false;
            ProgBarMinimum = "0";
            ProgBarMaximum = "0";
            ProgBarValue = "0";
            ProgBarStatusText = "Prozess abgeschlossen ";
            ProgBarStatusTextVisibility = Visibility.Hidden;

            // Set name for temporary user directory and files
            UserTmpFolderName = "DirectScanTmpFolder-F4C29FFD-0381-4EC6-9626-D7A91472EE29";
            UserTmpOrigFileName = "TmpOrgFile";
            UserTmpTransFileName = "TmpTransFile";
            ICThumbnailsIsEnabled = true;

            // The scanner list is read once here; GetCurrentScannerSources must be called again to
            // pick up devices attached later. The temp folder is then created, or emptied of files
            // left from an earlier run.
            GetCurrentScannerSources();
            CheckForUserTmpFolderAndClear();
        }

        #region UI Commands

        public ScanFromSource ScanFromSource
        {
            get { return _scanFromSource; }
            set { _scanFromSource = value; }
        }

        public ICommand OpenScannerSettings
        {
            get { return _openScannerSettings; }
            set { _openScannerSettings = value; }
        }

        public ICommand OpenLocalFile
        {
            get { return _openLocalFile; }
            set { _openLocalFile = value; }
        }

        public ICommand SaveImage
        {
            get { return _saveImage; }
            set { _saveImage = value; }
        }

        public ICommand SaveImageAs
        {
            get { return _saveImageAs; }
            set { _saveImageAs = value; }
        }

        public ICommand SaveToBraravio
        {
            get { return _saveToBraravio; }
            set { _saveToBraravio = value; }
        }

        public ICommand OCRImage
        {
            get { return _oCRImage; }
            set { _oCRImage = value; }
        }

        public ICommand CloseImage
        {
            get { return _closeImage; }
            set { _closeImage = value; }
        }

        public ICommand UndoEdit
        {
            get { return _undoEdit; }
            set { _undoEdit = value; }
        }

        public ICommand RedoEdit
        {
            get { return _redoEdit; }
            set { _redoEdit = value; }
        }

        public ICommand RotateImageLeft
        {
            get { return _rotateImageLeft; }
            set { _rotateImageLeft = value; }
        }

        public ICommand RotateImageRight
        {
            get { return _rotateImageRight; }
            set { _rotateImageRight = value; }
        }

        public ICommand FlipImage
        {
            get { return _flipImage; }
            set { _flipImage = value; }
        }

        public ICommand MirrorImage
        {
            get { return _mirrorImage; }
            set { _mirrorImage = value; }
        }

        public ICommand DeletePage
        {
            get { return _deletePage; }
            set { _deletePage = value; }
        }

        public ICommand PrintImage
        {
            get { return _printImage; }
            set { _printImage = value; }
        }

        public ICommand DeskewImage
        {
            get { return _deskewImage; }
            set { _deskewImage = value; }
        }

        public ICommand DespeckleImage
        {
            get { return _despeckleImage; }
            set { _despeckleImage = value; }
        }

        public ICommand ShowInfo
        {
            get { return _showInfo; }
            set { _showInfo = value; }
        }

        public ICommand NextPage
        {
            get { return _nextPage; }
            set { _nextPage = value; }
        }

        public ICommand PreviousPage
        {
            get { return _previousPage; }
            set { _previousPage = value; }
        }

        public ICommand ShowImageProps
        {
            get { return _showImageProps; }
            set { _showImageProps = value; }
        }

        public ICommand ScanFromSourceAndSaveToBraravio
        {
            get { return _scanFromSourceAndSaveToBraravio; }
            set { _scanFromSourceAndSaveToBraravio = value; }
        }

        #endregion

        #region Public Control References

        /// <summary>
        /// Every read looks the control up by name on the main window and overwrites the cache, so
        /// a value given to the setter lasts only until the next read, and the result is null if no
        /// element carries that name.
        /// </summary>
        public ImgScan ICImgScan
        {
            get
            {
                _iCImgScan = (ImgScan)Application.Current.MainWindow.FindName("ImgScan");
                return _iCImgScan;
            }
            set { _iCImgScan = value; }
        }

        public ImgEdit ICImgEdit
        {
            get
            {
                // Reading this property also refreshes _iCImgEdit, which RefreshImgEditProperties
                // reads directly; the constructor reads it early, so the field is filled before
                // any editor event arrives.
                _iCImgEdit = (ImgEdit)Application.Current.MainWindow.FindName("ImgEdit");
                return _iCImgEdit;
            }
            set
            {
                // Assigning an editor also republishes that editor's file properties, so bindings
                // follow the new control.
                _iCImgEdit = value;
                ImageProperties = _iCImgEdit.ImageFileProperties;
            }
        }

        public ImgThumbnails ICImgThumbnails
        {
            get
            {
                _iCImgThumbnails = (ImgThumbnails)Application.Current.MainWindow.FindName("ImgThumbnails");
                return _iCImgThumbnails;
            }
            set { _iCImgThumbnails = value; }
        }

        public ImgAnnotations ICImgAnnotations
        {
            get
            {
                _iCImgAnnotations = (ImgAnnotations)Application.Current.MainWindow.FindName("ImgAnnotations");
                return _iCImgAnnotations;
            }
            set { _iCImgAnnotations = value; }
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Image-level properties of the loaded file; RefreshImgEditProperties and
        /// ClearImgEditProperties set it, and each set raises a notification even when the value is
        /// unchanged.
        /// </summary>
        public ImageProperties ImageProperties
        {
            get { return _imageProperties; }
            set
            {
                _imageProperties = value;
                OnPropertyChanged("ImageProperties");
            }
        }

        public PageProperties ImagePageProperties
        {
            get { return _imagePageProperties; }
            set
            {
                _imagePageProperties = value;
                OnPropertyChanged("ImagePageProperties");
            }
        }

        public PageMetadata ImagePageMetaData
        {
            get { return _imagePageMetaData; }
            set
            {
                _imagePageMetaData = value;
                OnPropertyChanged("ImagePageMetaData");
            }
        }

        public Window AppWindow
        {
            get { return _appWindow; }
            set { _appWindow = value; }
        }

        public string UserTmpPath
        {
            get
            {
                // The getter returns the system temp path on every read and replaces any value
                // given to the setter.
                _userTmpPath = Path.GetTempPath();
                return _userTmpPath;
            }
            set { _userTmpPath = value; }
        }

        public string UserTmpOrigFileName
        {
            get { return _userTmpOrigFileName; }
            set { _userTmpOrigFileName = value; }
        }

        public string UserTmpTransFileName
        {
            get { return _userTmpTransFileName; }
            set { _userTmpTransFileName = value; }
        }

        public string UserTmpFolderName
        {
            get { return _userTmpFolderName; }
            set { _userTmpFolderName = value; }
        }

        public braraVio.Interop.Data.Application OrgApplication
        {
            get { return _orgApplication; }
            set { _orgApplication = value; }
        }

        public Field OrgDocumentField
        {
            get { return _orgDocumentField; }
            set { _orgDocumentField = value; }
        }

        public string InitialOrgRecordOID
        {
            get { return _initialOrgRecordOID; }
            set { _initialOrgRecordOID = value; }
        }

        public string OrgFullPathToTemplate
        {
            get { return _orgFullPathToTemplate; }
            set { _orgFullPathToTemplate = value; }
        }

        public string SaveToOrgFilePath
        {
            get { return _saveToOrgFilePath; }
            set { _saveToOrgFilePath = value; }
        }

        public bool LockAllUiElementsDuringThreadExecution
        {
            get { return _lockAllUiElementsDuringThreadExecution; }
            set
            {
                _lockAllUiElementsDuringThreadExecution = value;
                OnPropertyChanged("LockAllUiElementsDuringThreadExecution");
            }
        }

        /// <summary>
        /// Plain flag with no change notification; bindings are not told when it changes.
        /// </summary>
        public bool AfterScanActionReady
        {
            get { return _afterScanActionReady; }
            set { _afterScanActionReady = value; }
        }

        public DialogButtonResultEnum ScanFromSourceDialogResult
        {
            get { return _scanFromSourceDialogResult; }
            set { _scanFromSourceDialogResult = value; }
        }

        public DialogButtonResultEnum SaveImageAsDialogResult
        {
            get { return _saveImageAsDialogResult; }
            set { _saveImageAsDialogResult = value; }
        }

        public DialogButtonResultEnum SaveToDiscOrBraravioDialogResult
        {
            get { return _saveToDiscOrBraravioDialogResult; }
            set { _saveToDiscOrBraravioDialogResult = value; }
        }

        /// <summary>
        /// Filled from the scan control by GetCurrentScannerSources; each assignment replaces the
        /// whole list and raises one notification, since a List&lt;T&gt; reports no item changes of
        /// its own.
        /// </summary>
        public List<string> ScannerSources
        {
            get { return _scannerSources; }
            set
            {
                _scannerSources = value;
                OnPropertyChanged("ScannerSources");
            }
        }

        public string OCRResultText
        {
            get { return _oCRResultText; }
            set { _oCRResultText = value; }
        }

        /// <summary>
        /// Each capability property follows the same pattern: the setter stores the list and raises
        /// a notification under its own name, so the string passed to OnPropertyChanged must match
        /// the property name exactly.
        /// </summary>
        public List<ICAP_XFERMECH> SrcCapImageXferMechs
        {
            get { return _srcCapImageXferMechs; }
            set
            {
                _srcCapImageXferMechs = value;
                OnPropertyChanged("SrcCapImageXferMechs");
            }
        }

        public List<ICAP_IMAGEFILEFORMAT> SrcCapImageFileFormats
        {
            get { return _srcCapImageFileFormats; }
            set
            {
                _srcCapImageFileFormats = value;
                OnPropertyChanged("SrcCapImageFileFormats");
            }
        }

        public List<ICAP_ORIENTATION> SrcCapPaperOrientations
        {
            get { return _srcCapPaperOrientations; }
            set
            {
                _srcCapPaperOrientations = value;
                OnPropertyChanged("SrcCapPaperOrientations");
            }
        }

        public List<ICAP_SUPPORTEDSIZES> SrcCapPaperSizes
        {
            get { return _srcCapPaperSizes; }
            set
            {
                _srcCapPaperSizes = value;
                OnPropertyChanged("SrcCapPaperSizes");
            }
        }

        public List<ICAP_PIXELTYPE> SrcCapPixelTypes
        {
            get { return _srcCapPixelTypes; }
            set
            {
                _srcCapPixelTypes = value;
                OnPropertyChanged("SrcCapPixelTypes");
            }
        }

        public List<float> SrcCapXResolutions
        {
            get { return _srcCapXResolutions; }
            set
            {
                _srcCapXResolutions = value;
                OnPropertyChanged("SrcCapXResolutions");
            }
        }

        public List<float> SrcCapYResolutions
        {
            get { return _srcCapYResolutions; }
            set
            {
                _srcCapYResolutions = value;
                OnPropertyChanged("SrcCapYResolutions");
            }
        }

        public string[] ScrCapDuplexTypes
        {
            get { return _scrCapDuplexTypes; }
            set
            {
                _scrCapDuplexTypes = value;
                OnPropertyChanged("ScrCapDuplexTypes");
            }
        }

        public string[] SrcCapRemoveBlankPages
        {
            get { return _srcCapRemoveBlankPages; }
            set
            {
                _srcCapRemoveBlankPages = value;
                OnPropertyChanged("SrcCapRemoveBlankPages");
            }
        }

        public int? SrcCapBrightness
        {
            get { return _srcCapBrightness; }
            set
            {
                _srcCapBrightness = value;
                OnPropertyChanged("SrcCapBrightness");
            }
        }

        public int? SrcCapContrast
        {
            get { return _srcCapContrast; }
            set
            {
                _srcCapContrast = value;
                OnPropertyChanged("SrcCapContrast");
            }
        }

        public List<DocumentHandlingSelect> SrcCapWIAHandlingSelect
        {
            get { return _srcCapWIAHandlingSelect; }
            set
            {
                _srcCapWIAHandlingSelect = value;
                OnPropertyChanged("SrcCapWIAHandlingSelect");
            }
        }

        public List<CurrentIntent> SrcCapWIACurrentIntent
        {
            get { return _srcCapWIACurrentIntent; }
            set
            {
                _srcCapWIACurrentIntent = value;
                OnPropertyChanged("SrcCapWIACurrentIntent");
            }
        }

        public List<ImageFormat> SrcCapWIAImageFormat
        {
            get { return _srcCapWIAImageFormat; }
            set
            {
                _srcCapWIAImageFormat = value;
                OnPropertyChanged("SrcCapWIAImageFormat");
            }
        }

        public List<PageSize> SrcCapWIAPageSize
        {
            get { return _srcCapWIAPageSize; }
            set
            {
                _srcCapWIAPageSize = value;
                OnPropertyChanged("SrcCapWIAPageSize");
            }
        }

        public List<OrientationAndRotation> SrcCapWIAOrientation
        {
            get { return _srcCapWIAOrientation; }
            set
            {
                _srcCapWIAOrientation = value;
                OnPropertyChanged("SrcCapWIAOrientation");
            }
        }

        public int SrcCapWIABrightness
        {
            get { return _srcCapWIABrightness; }
            set
            {
                _srcCapWIABrightness = value;
                OnPropertyChanged("SrcCapWIABrightness");
            }
        }

        public int SrcCapWIAContrast
        {
            get { return _srcCapWIAContrast; }
            set
            {
                _srcCapWIAContrast = value;
                OnPropertyChanged("SrcCapWIAContrast");
            }
        }

        /// <summary>
        /// The notification name repeats the property's own spelling, SrcCapWIAResolutionperty,
        /// because bindings match on that exact name.
        /// </summary>
        public List<int> SrcCapWIAResolutionperty
        {
            get { return _srcCapWIAResolution; }
            set
            {
                _srcCapWIAResolution = value;
                OnPropertyChanged("SrcCapWIAResolutionperty");
            }
        }

        public List<AutoDeskew> SrcCapWIAAutoDeskew
        {
            get { return _srcCapWIAAutoDeskew; }
            set
            {
                _srcCapWIAAutoDeskew = value;
                OnPropertyChanged("SrcCapWIAAutoDeskew");
            }
        }

        /// <summary>
        /// WPF binding converts these strings to the bar's double values, so each must hold a
        /// parsable number such as "0".
        /// </summary>
        public string ProgBarMaximum
        {
            get { return _progBarMaximum; }
            set
            {
                _progBarMaximum = value;
                OnPropertyChanged("ProgBarMaximum");
            }
        }
        public string ProgBarValue
        {
            get { return _progBarValue; }
            set
            {
                _progBarValue = value;
                OnPropertyChanged("ProgBarValue");
            }
        }

        public bool ProgBarIndeterminate
        {
            get { return _progBarIndeterminate; }
            set
            {
                _progBarIndeterminate = value;
                OnPropertyChanged("ProgBarIndeterminate");
            }
        }

        public string ProgBarMinimum
        {
            get { return _progBarMinimum; }
            set
            {
                _progBarMinimum = value;
                OnPropertyChanged("ProgBarMinimum");
            }
        }

        public string ProgBarStatusText
        {
            get { return _progBarStatusText; }
            set
            {
                _progBarStatusText = value;
                OnPropertyChanged("ProgBarStatusText");
            }
        }

        public Visibility ProgBarStatusTextVisibility
        {
            get { return _progBarStatusTextVisibility; }
            set
            {
                _progBarStatusTextVisibility = value;
                OnPropertyChanged("ProgBarStatusTextVisibility");
            }
        }

        /// <summary>
        /// Set false in WorkingStarted and true in WorkingFinished, so the thumbnail strip can be
        /// disabled while editor work runs.
        /// </summary>
        public bool ICThumbnailsIsEnabled
        {
            get { return _iCThumbnailsIsEnabled; }
            set
            {
                _iCThumbnailsIsEnabled = value;
                OnPropertyChanged("ICThumbnailsIsEnabled");
            }
        }

        /// <summary>
        /// Text placed before the status messages in WorkingStarted and WorkingProgress; it is
        /// meant to be set before editor work starts so the messages name the task, and
        /// WorkingFinished clears it.
        /// </summary>
        public string ActualProcessDescription
        {
            get { return _actualProcessDescription; }
            set
            {
                _actualProcessDescription = value;
                OnPropertyChanged("ActualProcessDescription");
            }
        }
        public int SelectedPage
        {
            get
            {

                // The shown page number is the editor's SelectedPage plus one, so editor index 0
                // displays as page 1; the stored field is overwritten on each read.
                _selectedPage = ICImgEdit.SelectedPage +1 ;
                return _selectedPage;
            }
            set
            {
                _selectedPage = value;
                OnPropertyChanged("SelectedPage");
            }
        }

        public int PageCount
        {
            get
            {
                // Read straight from the editor each time; the setter only stores and notifies, so
                // RefreshImgEditProperties raises PageCount by name to make bindings read the
                // current count.
                _pageCount = ICImgEdit.PageCount;
                return _pageCount;
            }
            set
            {
                _pageCount = value;
                OnPropertyChanged("PageCount");
            }
        }

        public Visibility PageInformationTxtBlockVisibility
        {
            get
            {
                // Visible only when the editor holds at least one page, so an empty editor hides
                // the page information; PageCount 0 gives Hidden, 3 gives Visible.
                if (ICImgEdit.PageCount > 0)
                {
                    _pageInformationTxtBlockVisibility = System.Windows.Visibility.Visible;
                }
                else
                {
                    _pageInformationTxtBlockVisibility = System.Windows.Visibility.Hidden;
                }

                return _pageInformationTxtBlockVisibility;
            }
            set
            {
                _pageInformationTxtBlockVisibility = value;
                OnPropertyChanged("PageInformationTxtBlockVisibility");
            }
        }
        #endregion

        //Events
        #region Window Methods

        void MainWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Empties the temporary folder so scanned files do not remain after the application
            // exits; an error here shows a message but does not cancel the close.
            CheckForUserTmpFolderAndClear();
        }
        void MainWindow_Closed(object sender, EventArgs e)
        {
        }
        #endregion

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Implements INotifyPropertyChanged interface
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string propertyName)
        {
            // Copying the delegate to a local first keeps the null check and the call on the same
            // handler list, even if a subscriber detaches in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        #region ImageComponents Events
        /// <summary>
        /// Handles ImgScan, ImgView and ImgThumbnails controls Error event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="ControlName"></param>
        /// <param name="MethodName"></param>
        /// <param name="ErrorMessage"></param>
        protected void Components_ErrorOccurred(object sender, string ControlName, string MethodName, string ErrorMessage)
        {
            // Display error message thrown by control
            MessageBox.Show("Fehler in Komponente: '"+ControlName+"'.\r\nFehlerdetails:\r\n"+ErrorMessage+"\r\n", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            // After showing the control's error, the finish handler is called directly so the
            // progress bar resets and the UI unlocks, even when the failed work raises no finished
            // event of its own.
            ICImgEdit_WorkingFinished(this); // ... finish the process.
        }
        #endregion

        #region ImgEdit Events
        private void ICImgEdit_OCRCompleted(object sender, int PagePosition, ICImageWordList Result)
        {
        }
        private void ICImgEdit_TextSearchCompleted(object sender, int PagePosition, ICImageWordList Result, bool SearchFinished)
        {
        }
        private void ICImgEdit_ImageLoaded(object sender)
        {
            // Loading, closing and page changes all end in RefreshImgEditProperties, which
            // re-reads the editor's properties and re-raises page number, page count and
            // visibility.
            RefreshImgEditProperties();
        }
        private void ICImgEdit_ImageChanged(object sender)
        {
            RefreshImgEditProperties();
            // A change to the image content makes the thumbnails reload and the thumbnail of the
            // editor's current page refresh, so the strip matches the edited pages.
            ICImgThumbnails.ImgThumbnailsReload(true);
            ICImgThumbnails.ImgThumbnailsRefresh(ICImgEdit.Page);
        }
        private void ICImgEdit_ImageSaved(object sender, ImageSavedOutputEventArgs e)
        {
        }
        private void ICImgEdit_ImageClosed(object sender)
        {
            RefreshImgEditProperties();
        }
        private void ICImgEdit_PageDisplayed(object sender, int PagePosition)
        {
            RefreshImgEditProperties();
        }
        private void ICImgEdit_PageChanged(object sender, int PagePosition)
        {
            RefreshImgEditProperties();
        }
        private void ICImgEdit_SelectionMouseMove(object sender, Point Position)
        {
        }
        private void ICImgEdit_MouseWheel(object sender, MouseWheelEventArgs e)
        {
            //Allow zoom only when the control contains pages
            if (ICImgEdit.PageCount > 0)
            {
                //Set selection mode to Pan
                if (ICImgEdit.EnableSelectionType != ICSelectionType.Pan)
                {
                    // Wheel zoom switches the selection mode to Pan first; the assignment is
                    // skipped when it is already Pan.
                    ICImgEdit.EnableSelectionType = ICSelectionType.Pan;
                }
                //Perform image zoom in and out
                if (e.Delta > 0)
                {
                    // A positive wheel delta, from rolling the wheel away from the user, zooms in;
                    // zero or negative zooms out.
                    ICImgEdit.MoreZoom();
                }
                else
                {
                    ICImgEdit.LessZoom();
                }
            }
        }

        void ICImgEdit_WorkingStarted(object sender)
        {
            // Start of editor work: show an indeterminate bar with the task name, lock the UI and
            // disable thumbnails; WorkingFinished reverses each of these.
            ProgBarStatusText = ActualProcessDescription + " gestartet ... ";
            ProgBarIndeterminate = true;
            ProgBarStatusTextVisibility = Visibility.Visible;
            LockAllUiElementsDuringThreadExecution = true;
            ICThumbnailsIsEnabled = false;
        }
        void ICImgEdit_WorkingProgress(object sender, int Total, int Value)
        {
            ProgBarStatusText = ActualProcessDescription + " - Verarbeite Daten ... ";
            // The bar stays indeterminate while the numbers are written, so Total and Value update
            // the bound properties without the bar drawing them as a fill; Total 10 and Value 4
            // store "10" and "4".
            ProgBarIndeterminate = true;
            ProgBarMinimum = "0";
            ProgBarMaximum = Total.ToString();
            ProgBarValue = Value.ToString();
        }
        void ICImgEdit_WorkingFinished(object sender)
        {
            // Resets every progress value to the constructor's idle state, unlocks the UI, enables
            // thumbnails and clears the task name.
            ProgBarStatusText = "";
            ProgBarIndeterminate = false;
            ProgBarMinimum = "0";
            ProgBarMaximum = "0";
            ProgBarValue = "0";
            LockAllUiElementsDuringThreadExecution = false;
            ICThumbnailsIsEnabled = true;
            ActualProcessDescription = string.Empty;
            ProgBarStatusTextVisibility = Visibility.Hidden;
            // Asks WPF to re-query CanExecute on all commands right away, since the lock flag has
            // changed and WPF would otherwise wait for the next input event.
            CommandManager.InvalidateRequerySuggested();
        }
        #endregion


        #region ImgScanEvents
        /// <summary>
        /// Task done anytime a page is started to be scanned
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ICImgScan_ScanPageStarted(object sender, ImgScan.ScanStartedEventArgs e)
        {
        }
        /// <summary>
        /// Task done anytime a page is finished to be scanned
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ICImgScan_ScanPageFinished(object sender, ImgScan.ScanEventArgs e)
        {
        }

        /// <summary>
        /// Task done when a scanjob is starting scanning
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ICImgScan_ScanStarted(object sender, ImgScan.ScanStartedEventArgs e)
        {
        }

        /// <summary>
        /// Task done when a scanjob is finished scanning
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ICImgScan_ScanFinished(object sender, ImgScan.ScanEventArgs e)
        {
            // After each finished scan job, the host application's database is queried with a
            // fixed key; when the result is false, an information message is shown to the user.
            if (!OrgApplication.Database["OSDDS7"])
            {
                System.Windows.MessageBox.Show("Sie verwenden momentan eine\nbraraVio DMS Direct Scan 2.0 Demolizenz.\nAlle Seiten werden nun mit einer Demo-Kennzeichnung versehen.", "OSDDS7 Featurecode ist nicht aktiv!", MessageBoxButton.OK);
            }
        }
        #endregion

        #region ImgThumbnailsEvents
        /// <summary>
        /// Task done whenever a thumbnail is being dragged
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="DragImageThumbnail"></param>
        /// <param name="DropImageThumbnail"></param>
        void ICImgThumbnails_ThumbnailDragFinished(object sender, ThumbnailObject DragImageThumbnail, ThumbnailObject DropImageThumbnail)
        {
            // Check event arguments to issue paging changes
            if (ICImgEdit.PageCount > System.Convert.ToInt32(DragImageThumbnail.ThumbnailIndex))
            {
                // Move drag thumbnail to drop thumbnail location
                if (DropImageThumbnail != null)
                    ICImgEdit.MovePage(DragImageThumbnail.ThumbnailIndex, DropImageThumbnail.ThumbnailIndex);
            }
        }

        /// <summary>
        /// Task done whenever a thumbnail is selected
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="ImageThumbnail"></param>
        void ICImgThumbnails_ThumbnailSelected(object sender, ThumbnailObject ImageThumbnail)
        {
            // Selecting a thumbnail sets the scan control's insert position to the editor's
            // selected page, so the next scan places its pages at that position.
            ICImgScan.InsertAtPosition = ICImgEdit.SelectedPage;
        }
        #endregion


        #region Public Methods
        internal void GetCurrentScannerSources()
        {
            // The scan control returns a non-generic collection; Cast<string> throws if an entry
            // is not a string, and the result is a new list, so the property raises its
            // notification.
            ScannerSources = ICImgScan.GetScannerSources().Cast<string>().ToList();
        }

        internal string ChooseFolder()
        {
            // Returns "" when the dialog is cancelled, otherwise the chosen folder with a
            // backslash appended so a file name can follow directly; C:\Scans gives C:\Scans\,
            // while a drive root such as C:\ already ends in a backslash and comes back with two.
            string response = "";
            Forms.FolderBrowserDialog folderBrowserDialog = new Forms.FolderBrowserDialog();
            Forms.DialogResult result = folderBrowserDialog.ShowDialog();

            if (result == Forms.DialogResult.OK)
            {
                response = folderBrowserDialog.SelectedPath + "\\";
            }

            return response;
        }

        internal void RefreshImgEditProperties()
        {
            // Each property is set to null before its new value so every binding sees a change,
            // even when the editor returns the same object instance as before; the reads go
            // through the cached _iCImgEdit field.
            ImageProperties = null;
            ImageProperties = _iCImgEdit.ImageFileProperties;
            ImagePageProperties = null;
            ImagePageProperties = _iCImgEdit.ImagePageProperties;
            ImagePageMetaData = null;
            ImagePageMetaData = _iCImgEdit.ImagePageMetadata;
            // These three are computed in their getters, so naming them here is how bindings learn
            // to re-read them.
            OnPropertyChanged("PageInformationTxtBlockVisibility");
            OnPropertyChanged("SelectedPage");
            OnPropertyChanged("PageCount");
        }

        /// <summary>
        /// Clears the three bound property objects without touching the editor; unlike
        /// RefreshImgEditProperties it does not re-raise page number, count or visibility.
        /// </summary>
        internal void ClearImgEditProperties()
        {
            ImageProperties = null;
            ImagePageProperties = null;
            ImagePageMetaData = null;
        }

        /// <summary>
        /// Parses a page list of comma-separated numbers and from-to ranges, given 1-based, into
        /// distinct 0-based indexes in input order, limited to 1..max; with max 10, "1-3,5" gives
        /// [0,1,2,4] and "5,5" gives [4]. Null is returned for null or empty input, a range with
        /// more than one dash, a range whose start is not below its end (so "3-3" fails), a range
        /// outside 1..max, a single page below 1, or text that does not parse, which also shows an
        /// error box.
        /// </summary>
        internal List<int> GetPageRange(string pageRange, int max)
        {
            List<int> rngpages = new List<int>();
            try
            {
                if (pageRange == null || pageRange == "")
                {
                    return null;
                }

                // A trailing comma leaves an empty entry, which fails to convert and so returns
                // null through the catch.
                string[] pg = pageRange.Split(Convert.ToChar(","));
                foreach (string pags in pg)
                {
                    // Any entry with a dash is taken as a range, a leading minus too: "-2" splits
                    // into "" and "2", and converting the empty part fails, giving null.
                    if (pags.IndexOf("-") > -1)
                    {
                        string[] rpgs = pags.Split(Convert.ToChar("-"));
                        if (rpgs.Length != 2)
                        {
                            return null;
                        }

                        int pgFrom = Convert.ToInt32(rpgs[0]);
                        int pgTo = Convert.ToInt32(rpgs[1]);

                        if (pgFrom >= pgTo)
                        {
                            return null;
                        }

                        // Both ends must lie in 1..max; with max 5, "4-6" returns null at once,
                        // discarding pages gathered from earlier entries.
                        if (pgFrom > 0 && pgFrom <= max && pgTo > 0 && pgTo <= max)
                        {
                            // Runs from pgFrom-1 to pgTo-1 inclusive: for "2-4", cnt takes 1, 2
                            // and 3, and indexes already added by earlier entries are skipped.
                            for (int cnt = pgFrom - 1; cnt < pgTo; cnt++)
                            {
                                if (!rngpages.Contains(cnt))
                                    rngpages.Add(cnt);
                            }
                        }
                        else
                        {
                            return null;
                        }

                    }
                    else
                    {
                        int nmbr = 0;
                        nmbr = Convert.ToInt32(pags);
                        if (nmbr > 0)
                        {
                            // A single page above max is skipped silently, unlike an out-of-range
                            // range, which returns null; with max 3, "5" yields an empty list and
                            // "2-5" yields null.
                            if (!rngpages.Contains(nmbr-1) && nmbr <= max)
                                rngpages.Add(nmbr - 1);
                        }
                        else
                        {
                            // Zero as a single page returns null; a negative number never reaches
                            // here, since its minus sign sends it down the range branch.
                            return null;
                        }
                    }
                }
            }

            catch (Exception ext)
            {
                // Conversion failures, such as a non-numeric entry or a value beyond int range,
                // land here: the message is shown and null returned, as for other invalid input.
                System.Windows.MessageBox.Show("Fehler beim Zusammenstellen der 'page range':\n" + ext.Message, "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }
            // Input whose only entries are skipped single pages returns an empty list rather than
            // null, so callers meet both results.
            return rngpages;
        }

        /// <summary>
        /// Check for UserTmpPath to create a temporary directory for the user
        /// </summary>
        internal void CheckForUserTmpFolderAndClear()
        {
            // Same folder SetSelectedICScanUserProperties uses for scan output, so whatever the
            // scanner wrote there is removed on the next start or close.
            string DirectoryPath = Path.Combine(UserTmpPath, UserTmpFolderName);

            try
            {
                // Only files directly inside the folder are deleted; subfolders and their content
                // stay. A file that cannot be deleted throws, which stops the remaining deletes
                // and falls through to the message box.
                if (!Directory.Exists(DirectoryPath))
                {
                    // Create new temporary directory
                    Directory.CreateDirectory(DirectoryPath);
                }
                else
                {
                    // Clean temporary directory
                    Array.ForEach(Directory.GetFiles(DirectoryPath), File.Delete);
                }
            }
            catch(Exception e)
            {
                System.Windows.MessageBox.Show("Fehler beim Anlegen/Säubern des UserTemp Ordners:\n " + e.Message, "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }
        internal void SetSelectedICEditUserProperties()
        {
            List<int> rngpages = new List<int>();

            // The stored page range is parsed against the editor's current page count, so the
            // pages to save must already be loaded; a blank or invalid range gives null, which is
            // passed on as SavePageRange.
            rngpages = GetPageRange(Properties.Settings.Default.ICEditSavePageRange, ICImgEdit.PageCount);

            //Set properties of User.
            ICImgEdit.SaveImageFormat = (ImageComponents.WPF.ImgEdit.ICImageOutputFormat)Convert.ToInt32(Properties.Settings.Default.ICEditSaveImageFormat);
            // Stored settings are converted to int and cast to the editor's enums; such a cast
            // does not check that the number names a defined member.
            ICImgEdit.SaveImageCompression = (ImageComponents.WPF.ImgEdit.ICImageCompression)Convert.ToInt32(Properties.Settings.Default.ICEditSaveImageCompression);
            ICImgEdit.SavePageOptions = (ICImageSavePageOptions)Convert.ToInt32(Properties.Settings.Default.ICEditSavePageOptions);
            ICImgEdit.SaveJPGQuality = Properties.Settings.Default.ICEditSaveJPGQuality;
            ICImgEdit.SavePageRange = rngpages;
            ICImgEdit.SavePDFAsSearchable = Properties.Settings.Default.ICEditSavePDFAsSearchable;
            ICImgEdit.SavePNGFlags = (ICPNGImageFlags)Convert.ToInt32(Properties.Settings.Default.ICEditSavePNGFlags);
            ICImgEdit.SavePDFAsPDFA = Properties.Settings.Default.ICEditSavePDFAsPDFA;

            ICImgEdit.OCRLanguagesPath = "";
            // OCR language and type are cast straight from the stored values, while the OCR page
            // type is always set to Automatic regardless of settings.
            ICImgEdit.ImageOCRLanguage = (ICImageOCRLanguages)Properties.Settings.Default.OCRLanguage;
            ICImgEdit.ImageOCRType = (ICImageOCRType)Properties.Settings.Default.OCRType;
            ICImgEdit.ImageOCRPageType = ICImageOCRPageType.Automatic;
            ICImgEdit.OCRAutoOrientation = Properties.Settings.Default.OCRAutoOrientation;
            ICImgEdit.OCRNumericOnly = Properties.Settings.Default.OCRNumericOnly;
            ICImgEdit.OCRBlackList = Properties.Settings.Default.OCRBlackList;
            ICImgEdit.OCRWhiteList = Properties.Settings.Default.OCRWhiteList;
        }


        internal void SetSelectedICScanUserProperties()
        {
            // The barcode type list is cleared before adding, so separation uses exactly one
            // barcode type, the stored one, and the default orientation only.
            ICImgScan.ImageSeparationSettings.BarcodeTypes.Clear();
            ICImgScan.ImageSeparationSettings.BarcodeTypes.Add((ICImageBarcodeType)Properties.Settings.Default.BarcodeSeparationType);

            ICImgScan.ImageSeparationSettings.BarcodeOrientations.Clear();
            ICImgScan.ImageSeparationSettings.BarcodeOrientations.Add(ICImageBarcodeOrientation.Default);

            ICImgScan.ImageSeparationSettings.BarcodeSeparationValue = Properties.Settings.Default.BarcodeSeparationValue;

            ICImgScan.ImageSeparationSettings.PageCountSeparationValue = Properties.Settings.Default.PageCountSeparation;
            
            ICImgScan.ImageSeparationSettings.IsBarcodeInFirstPage = Properties.Settings.Default.IsBarcodeInFirstPage;

            ICImgScan.ImageSeparationSettings.RemoveBarcodePage = Properties.Settings.Default.RemoveBarcodePage;

            // Besides the stored settings applied below, the scan save format is fixed to PDF and
            // the file name prefix to a constant, whatever the settings hold.
            ICImgScan.EnableMessageLoop = true;

            // Active source for the next scan
            ICImgScan.ActiveSourceName = Properties.Settings.Default.ActiveSourceName;

            // Image acquire mode
            ICImgScan.ImageAcquireMode = (ICImageAcquireMode)Properties.Settings.Default.AcquireMode;

            // Save image format
            ICImgScan.SaveImageFormat = ImageComponents.WPF.ImgScan.ICImageOutputFormat.PDF;

            // Save image compression
            ICImgScan.SaveImageCompression = (ImageComponents.WPF.ImgScan.ICImageCompression)Properties.Settings.Default.ImageCompression;

            // Remove blank pages identification
            ICImgScan.RemoveBlankPages = Properties.Settings.Default.RemoveBlankPages;

            // Image according values
            ICImgScan.ImageBinarizationFilter = (ICImageBinarizationFilterType)Properties.Settings.Default.BinarizationFilterType;

            // Show scanner settings UI if applicable
            ICImgScan.ShowScannerUI = Properties.Settings.Default.ShowScannerUI;

            // Driver type
            ICImgScan.DeviceDriverType = (ICDeviceDriverType)Properties.Settings.Default.DriverType;

            // Image file name prefix
            ICImgScan.SaveFileNamePrefix = "RenameMe";

            // Tmp image path
            string DirectoryPath = Path.Combine(UserTmpPath, UserTmpFolderName + "\\");
            // Combining with a name that ends in a backslash yields the temp folder path with a
            // trailing separator, so scan files land inside that folder.
            ICImgScan.ImageFileDirectory = DirectoryPath;

            // Check for preferences flag and props
            if (Properties.Settings.Default.UsePreferences)
            {
                // With preferences on, the stored device settings are pushed to the source for
                // whichever driver type was just set; with them off, only the feeder flags are
                // switched on.
                if (ICImgScan.DeviceDriverType == ICDeviceDriverType.TWAIN)
                {
                    UpdateDeviceTWAINSettings();
                }
                else
                {
                    UpdateDeviceWIASettings();
                }
            }
            else
            {
                CheckBasicTWAINWIASettings();
            }
        }

        private void CheckBasicTWAINWIASettings()
        {
            // Only TWAIN capabilities are touched here: feeder and auto-feed are each turned on
            // when the source reports a value for them, and left alone when it reports null.
            if (ICImgScan.GetTwainSettings.TwainCapabilities.IsFeederEnabled != null)
            {
                ICImgScan.SetTwainSettings.TwainCapabilities.IsFeederEnabled = true;
            }

            if (ICImgScan.GetTwainSettings.TwainCapabilities.IsAutoFeedEnabled != null)
            {
                ICImgScan.SetTwainSettings.TwainCapabilities.IsAutoFeedEnabled = true;
            }
        }

        internal void UpdateDeviceWIASettings()
        {
            // Nothing happens unless the scan control is set to WIA. Each block below keeps one
            // rule: if the device reports the capability, publish its choices, then apply the
            // stored setting when it is not -1, or else copy the device's current value into the
            // setting; if the device reports nothing, store -1.
            if (ICImgScan.DeviceDriverType == ICDeviceDriverType.WIA)
            {
                // DocumentHandlingCapabilities
                if (ICImgScan.GetWiaSettings.WIADeviceSettings.DocumentHandlingCapabilities != null)
                {
                    SrcCapWIAHandlingSelect = ICImgScan.GetWiaSettings.WIADeviceSettings.DocumentHandlingCapabilities;

                    if (Properties.Settings.Default.WIAHandlingSelect != -1)
                    {
                        // Enum.Parse on the number's text maps the stored int to the member with
                        // that value, so a stored 2 becomes (DocumentHandlingSelect)2; Parse
                        // accepts any numeric text, including numbers that name no member.
                        ICImgScan.SetWiaSettings.WIAImageSettings.DocumentHandlingSelect = (DocumentHandlingSelect)Enum.Parse(typeof(DocumentHandlingSelect), Properties.Settings.Default.WIAHandlingSelect.ToString());
                    }
                    else
                    {
                        // With no stored choice yet, the device's present value becomes the stored
                        // one, so later calls apply it back.
                        Properties.Settings.Default.WIAHandlingSelect = (int)ICImgScan.GetWiaSettings.WIAImageSettings.DocumentHandlingSelect;
                    }
                }
                else
                {
                    Properties.Settings.Default.WIAHandlingSelect = -1;
                }


                //CurrentIntents
                if (ICImgScan.GetWiaSettings.WIAImageSettings.CurrentIntents != null)
                {

                    SrcCapWIACurrentIntent = ICImgScan.GetWiaSettings.WIAImageSettings.CurrentIntents;

                    if (Properties.Settings.Default.WIACurrentIntent != -1)
                    {
                        ICImgScan.SetWiaSettings.WIAImageSettings.CurrentIntent = (CurrentIntent)Enum.Parse(typeof(CurrentIntent), Properties.Settings.Default.WIACurrentIntent.ToString());
                    }
                    else
                    {
                        Properties.Settings.Default.WIACurrentIntent = (int)ICImgScan.GetWiaSettings.WIAImageSettings.CurrentIntent;
                    }
                }
                else
                {
                    Properties.Settings.Default.WIACurrentIntent = -1;
                }

                //PageSize
                if (ICImgScan.GetWiaSettings.WIAImageSettings.PageSize != null)
                {
                    // The page size choices are every PageSize member, not a list reported by the
                    // device.
                    SrcCapWIAPageSize = Enum.GetValues(typeof(PageSize)).Cast<PageSize>().ToList();

                    if (Properties.Settings.Default.WIAPageSize != -1)
                    {
                        ICImgScan.SetWiaSettings.WIAImageSettings.PageSize = (PageSize)Enum.Parse(typeof(PageSize), Properties.Settings.Default.WIAPageSize.ToString());
                    }
                    else
                    {
                        Properties.Settings.Default.WIAPageSize = (int)ICImgScan.GetWiaSettings.WIAImageSettings.PageSize;
                    }
                }
                else
                {
                    Properties.Settings.Default.WIAPageSize = -1;
                }



                //HorizontalResolutions
                if (ICImgScan.GetWiaSettings.WIADeviceSettings.HorizontalResolutions != null)
                {
                    SrcCapWIAResolutionperty = ICImgScan.GetWiaSettings.WIADeviceSettings.HorizontalResolutions;

                    if (Properties.Settings.Default.WIAResolution != -1)
                    {
                        // One stored resolution is applied to both directions; when the setting is
                        // unset, only the horizontal value is copied back.
                        ICImgScan.SetWiaSettings.WIAImageSettings.HorizontalResolution = Properties.Settings.Default.WIAResolution;
                        ICImgScan.SetWiaSettings.WIAImageSettings.VerticalResolution = Properties.Settings.Default.WIAResolution;
                    }
                    else
                    {
                        Properties.Settings.Default.WIAResolution = ICImgScan.GetWiaSettings.WIAImageSettings.HorizontalResolution;
                    }
                }
                else
                {
                    Properties.Settings.Default.WIAResolution = -1;
                }

                if (ICImgScan.GetWiaSettings.WIAImageSettings.AutoDeskew != null)
                {
                    // As with page size, the deskew choices are every AutoDeskew member rather
                    // than device-reported values.
                    SrcCapWIAAutoDeskew = Enum.GetValues(typeof(AutoDeskew)).Cast<AutoDeskew>().ToList();

                    if (Properties.Settings.Default.WIAAutoDeskew != -1)
                    {
                        ICImgScan.SetWiaSettings.WIAImageSettings.AutoDeskew = (AutoDeskew)Enum.Parse(typeof(AutoDeskew), Properties.Settings.Default.WIAAutoDeskew.ToString());
                    }
                    else
                    {
                        Properties.Settings.Default.WIAAutoDeskew = (int)ICImgScan.GetWiaSettings.WIAImageSettings.AutoDeskew;
                    }
                }
                else
                {
                    // Unlike the TWAIN method, this method does not call Settings.Save, so the
                    // values it writes to the settings are not persisted by it.
                    Properties.Settings.Default.WIAAutoDeskew = -1;
                }

            }
        }

        internal void UpdateDeviceTWAINSettings()
        {
            //Set twaincapabilities.
            ICImgScan.ActiveSourceName = Properties.Settings.Default.ActiveSourceName.ToString();

            // CapPaperSize
            if (ICImgScan.GetTwainSettings.TwainICapabilities.PaperSizeValue != null)
            {
                // The active source is set again first so the capability reads below query the
                // stored source. Paper size follows the same -1 rule as the WIA method: choices
                // come from the device's capability values, the stored value is applied when set,
                // and otherwise the device's current size is stored.
                SrcCapPaperSizes = ICImgScan.GetTwainSettings.TwainICapabilities.ICapabilitiesValues.PaperSizes;

                if (Properties.Settings.Default.CapPaperSize != -1)
                {
                    ICImgScan.SetTwainSettings.TwainICapabilities.PaperSizeValue = (ICAP_SUPPORTEDSIZES)Enum.Parse(typeof(ICAP_SUPPORTEDSIZES), Properties.Settings.Default.CapPaperSize.ToString());
                }
                else
                {
                    Properties.Settings.Default.CapPaperSize = (int)ICImgScan.GetTwainSettings.TwainICapabilities.PaperSizeValue;
                }

            }
            else
            {
                Properties.Settings.Default.CapPaperSize = -1;
            }


            // CapPixelType
            if (ICImgScan.GetTwainSettings.TwainICapabilities.PixelTypeValue != null)
            {
                // Pixel types follow the same rule; the stored int maps to an ICAP_PIXELTYPE
                // member by value through Enum.Parse.
                SrcCapPixelTypes = ICImgScan.GetTwainSettings.TwainICapabilities.ICapabilitiesValues.PixelTypes;

                if (Properties.Settings.Default.CapPixelType != -1)
                {
                    ICImgScan.SetTwainSettings.TwainICapabilities.PixelTypeValue = (ICAP_PIXELTYPE)Enum.Parse(typeof(ICAP_PIXELTYPE), Properties.Settings.Default.CapPixelType.ToString());
                }
                else
                {
                    Properties.Settings.Default.CapPixelType = (int)ICImgScan.GetTwainSettings.TwainICapabilities.PixelTypeValue;
                }
            }
            else
            {
                Properties.Settings.Default.CapPixelType = -1;
            }

            // CapXResolution
            if (ICImgScan.GetTwainSettings.TwainICapabilities.XResolutionValue != null)
            {
                SrcCapXResolutions = ICImgScan.GetTwainSettings.TwainICapabilities.ICapabilitiesValues.XResolutions;

                if (Properties.Settings.Default.CapXResolution != -1)
                {
                    // The stored X resolution is applied to both X and Y. It passes through
                    // ToString and Convert.ToSingle under the same thread culture, so 300.5
                    // formats as "300,5" and parses back unchanged.
                    ICImgScan.SetTwainSettings.TwainICapabilities.XResolutionValue = Convert.ToSingle(Properties.Settings.Default.CapXResolution.ToString());
                    ICImgScan.SetTwainSettings.TwainICapabilities.YResolutionValue = Convert.ToSingle(Properties.Settings.Default.CapXResolution.ToString());
                }
                else
                {
                    // When unset, only the device's X resolution is stored, cast to float.
                    Properties.Settings.Default.CapXResolution = (float)ICImgScan.GetTwainSettings.TwainICapabilities.XResolutionValue;
                }
            }
            else
            {
                Properties.Settings.Default.CapXResolution = -1;
            }


            // IsFeederEnabled
            if (ICImgScan.GetTwainSettings.TwainCapabilities.IsFeederEnabled != null)
            {
                // Boolean capabilities are stored as a tri-state int: -1 unset or unsupported, 0
                // off, 1 on. Convert.ToBoolean turns any nonzero into true, so 1 enables the
                // feeder and 0 disables it.
                if (Properties.Settings.Default.CapIsFeederEnabled != -1)
                {
                    ICImgScan.SetTwainSettings.TwainCapabilities.IsFeederEnabled = Convert.ToBoolean(Properties.Settings.Default.CapIsFeederEnabled);
                }
                else
                {
                    // With no stored choice, the device's current state is recorded: true becomes
                    // 1, false becomes 0.
                    Properties.Settings.Default.CapIsFeederEnabled = (((bool)ICImgScan.GetTwainSettings.TwainCapabilities.IsFeederEnabled == true) ? 1 : 0);
                }
            }
            else
            {
                Properties.Settings.Default.CapIsFeederEnabled = -1;
            }


            // CapIsAutoFeedEnabled
            if (ICImgScan.GetTwainSettings.TwainCapabilities.IsAutoFeedEnabled != null)
            {
                if (Properties.Settings.Default.CapIsAutoFeedEnabled != -1)
                {
                    ICImgScan.SetTwainSettings.TwainCapabilities.IsAutoFeedEnabled = Convert.ToBoolean(Properties.Settings.Default.CapIsAutoFeedEnabled);
                }
                else
                {
                    Properties.Settings.Default.CapIsAutoFeedEnabled = (((bool)ICImgScan.GetTwainSettings.TwainCapabilities.IsAutoFeedEnabled == true) ? 1 : 0);
                }
            }
            else
            {
                Properties.Settings.Default.CapIsAutoFeedEnabled = -1;
            }

            // IsAutoDeskewEnabled
            if (ICImgScan.GetTwainSettings.TwainCapabilities.IsAutoDeskewEnabled != null)
            {
                if (Properties.Settings.Default.CapIsAutoDeskewEnabled != -1)
                {
                    ICImgScan.SetTwainSettings.TwainCapabilities.IsAutoDeskewEnabled = Convert.ToBoolean(Properties.Settings.Default.CapIsAutoDeskewEnabled);
                }
                else
                {
                    Properties.Settings.Default.CapIsAutoDeskewEnabled = (((bool)ICImgScan.GetTwainSettings.TwainCapabilities.IsAutoDeskewEnabled == true) ? 1 : 0);
                }
            }
            else
            {
                Properties.Settings.Default.CapIsAutoDeskewEnabled = -1;
            }

            // IsAutoBrightEnabled
            if (ICImgScan.GetTwainSettings.TwainICapabilities.IsAutoBrightEnabled != null)
            {
                // Auto brightness is read from the image capability object, while the feeder and
                // deskew flags come from the general capability object.
                if (Properties.Settings.Default.CapIsAutoBrightEnabled != -1)
                {
                    ICImgScan.SetTwainSettings.TwainICapabilities.IsAutoBrightEnabled = Convert.ToBoolean(Properties.Settings.Default.CapIsAutoBrightEnabled);
                }
                else
                {
                    Properties.Settings.Default.CapIsAutoBrightEnabled = (((bool)ICImgScan.GetTwainSettings.TwainICapabilities.IsAutoBrightEnabled == true) ? 1 : 0);
                }
            }
            else
            {
                Properties.Settings.Default.CapIsAutoBrightEnabled = -1;
            }

            // All values written above, including -1 markers for unsupported capabilities, are
            // persisted in one call at the end.
            Properties.Settings.Default.Save();
        }


        internal void BurnDemoAnnotation(int pageNr)
        {
            // Stamps a semi-transparent diagonal text across a page and burns it into the image.
            // Sizes come from the page currently shown in the editor, not from pageNr, so they
            // match only when that page is the one displayed.
            ICStampAnnotation objStamp = new ICStampAnnotation();
            objStamp.Text = "braraVio DMS Direct Scan 2.0 - Demo Version";
            
            double size = 0;

            // Font size grows in steps with page width: up to 600 gives 14, up to 800 gives 16, up
            // to 1000 gives 20, up to 1500 gives 32, up to 2000 gives 48, wider gives 72; each
            // bound is inclusive, so width 600 gives 14 and width 1240 gives 32.
            if (ICImgEdit.ImagePageProperties.Width <= 600)
            {
                size = 14;
            }
            else if(ICImgEdit.ImagePageProperties.Width <= 800)
            {
                size = 16;
            }
            else if (ICImgEdit.ImagePageProperties.Width <= 1000)
            {
                size = 20;
            }
            else if (ICImgEdit.ImagePageProperties.Width <= 1500)
            {
                size = 32;
            }
            else if (ICImgEdit.ImagePageProperties.Width <= 2000)
            {
                size = 48;
            }
            else if (ICImgEdit.ImagePageProperties.Width > 2000)
            {
                size = 72;
            }
            objStamp.TextFont.FontSize = size;
            // The stamp box spans the full page size and is offset by a third of the height and a
            // sixth of the width using integer division; for a 2480 by 3508 page, X is 413 and Y
            // is 1169.
            objStamp.Height = Convert.ToDouble(ICImgEdit.ImagePageProperties.Height);
            objStamp.Width = Convert.ToDouble(ICImgEdit.ImagePageProperties.Width);
            objStamp.Y = Convert.ToDouble((Convert.ToInt32(ICImgEdit.ImagePageProperties.Height) / 3));
            objStamp.X =  Convert.ToDouble((Convert.ToInt32(ICImgEdit.ImagePageProperties.Width) / 6));
            objStamp.TextAngle = 45;
            objStamp.TextFont.IsBold = true;
            // Alpha 128 of 255 makes the red text about half transparent, so page content stays
            // visible under it.
            System.Windows.Media.Color c = System.Windows.Media.Color.FromArgb(128, 255, 0, 0);
            objStamp.TextColor = c;
                        ICImgAnnotations.AddStamp(objStamp);
            // The stamp is first added to the annotation layer, then burned into the given page,
            // merging it into that page's image.
            ICImgAnnotations.BurnAnnotations(pageNr);
        }
        #endregion
    }
}
