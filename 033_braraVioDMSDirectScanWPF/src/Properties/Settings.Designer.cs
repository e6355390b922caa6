namespace braraVio.DMS_DirectScanWPF.Properties {
    
    
    // The scan program's user settings: scanner source and driver, TWAIN/WIA capabilities, separation,
    // output format and compression of the editor's save, and OCR options.
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int AcquireMode {
            get {
                return ((int)(this["AcquireMode"]));
            }
            set {
                this["AcquireMode"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ActiveSourceName {
            get {
                return ((string)(this["ActiveSourceName"]));
            }
            set {
                this["ActiveSourceName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int BarcodeSeparationType {
            get {
                return ((int)(this["BarcodeSeparationType"]));
            }
            set {
                this["BarcodeSeparationType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string BarcodeSeparationValue {
            get {
                return ((string)(this["BarcodeSeparationValue"]));
            }
            set {
                this["BarcodeSeparationValue"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int BinarizationFilterType {
            get {
                return ((int)(this["BinarizationFilterType"]));
            }
            set {
                this["BinarizationFilterType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int CapIsAutoBrightEnabled {
            get {
                return ((int)(this["CapIsAutoBrightEnabled"]));
            }
            set {
                this["CapIsAutoBrightEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int CapIsAutoDeskewEnabled {
            get {
                return ((int)(this["CapIsAutoDeskewEnabled"]));
            }
            set {
                this["CapIsAutoDeskewEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int CapIsAutoFeedEnabled {
            get {
                return ((int)(this["CapIsAutoFeedEnabled"]));
            }
            set {
                this["CapIsAutoFeedEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int CapIsFeederEnabled {
            get {
                return ((int)(this["CapIsFeederEnabled"]));
            }
            set {
                this["CapIsFeederEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int CapPaperSize {
            get {
                return ((int)(this["CapPaperSize"]));
            }
            set {
                this["CapPaperSize"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("2")]
        public int CapPixelType {
            get {
                return ((int)(this["CapPixelType"]));
            }
            set {
                this["CapPixelType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("200")]
        public float CapXResolution {
            get {
                return ((float)(this["CapXResolution"]));
            }
            set {
                this["CapXResolution"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int DriverType {
            get {
                return ((int)(this["DriverType"]));
            }
            set {
                this["DriverType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool EnableCommandMenus {
            get {
                return ((bool)(this["EnableCommandMenus"]));
            }
            set {
                this["EnableCommandMenus"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int ICEditSaveImageCompression {
            get {
                return ((int)(this["ICEditSaveImageCompression"]));
            }
            set {
                this["ICEditSaveImageCompression"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("6")]
        public int ICEditSaveImageFormat {
            get {
                return ((int)(this["ICEditSaveImageFormat"]));
            }
            set {
                this["ICEditSaveImageFormat"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ICEditSaveImageOutputPath {
            get {
                return ((string)(this["ICEditSaveImageOutputPath"]));
            }
            set {
                this["ICEditSaveImageOutputPath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("75")]
        public int ICEditSaveJPGQuality {
            get {
                return ((int)(this["ICEditSaveJPGQuality"]));
            }
            set {
                this["ICEditSaveJPGQuality"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ICEditSavePDFAsPDFA {
            get {
                return ((bool)(this["ICEditSavePDFAsPDFA"]));
            }
            set {
                this["ICEditSavePDFAsPDFA"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ICEditSavePDFAsSearchable {
            get {
                return ((bool)(this["ICEditSavePDFAsSearchable"]));
            }
            set {
                this["ICEditSavePDFAsSearchable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int ICEditSavePNGFlags {
            get {
                return ((int)(this["ICEditSavePNGFlags"]));
            }
            set {
                this["ICEditSavePNGFlags"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int ICEditSavePageOptions {
            get {
                return ((int)(this["ICEditSavePageOptions"]));
            }
            set {
                this["ICEditSavePageOptions"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ICEditSavePageRange {
            get {
                return ((string)(this["ICEditSavePageRange"]));
            }
            set {
                this["ICEditSavePageRange"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int ImageCompression {
            get {
                return ((int)(this["ImageCompression"]));
            }
            set {
                this["ImageCompression"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("6")]
        public int ImageFormat {
            get {
                return ((int)(this["ImageFormat"]));
            }
            set {
                this["ImageFormat"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IsBarcodeInFirstPage {
            get {
                return ((bool)(this["IsBarcodeInFirstPage"]));
            }
            set {
                this["IsBarcodeInFirstPage"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OCRAutoOrientation {
            get {
                return ((bool)(this["OCRAutoOrientation"]));
            }
            set {
                this["OCRAutoOrientation"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string OCRBlackList {
            get {
                return ((string)(this["OCRBlackList"]));
            }
            set {
                this["OCRBlackList"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int OCRLanguage {
            get {
                return ((int)(this["OCRLanguage"]));
            }
            set {
                this["OCRLanguage"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OCRNumericOnly {
            get {
                return ((bool)(this["OCRNumericOnly"]));
            }
            set {
                this["OCRNumericOnly"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int OCRType {
            get {
                return ((int)(this["OCRType"]));
            }
            set {
                this["OCRType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string OCRWhiteList {
            get {
                return ((string)(this["OCRWhiteList"]));
            }
            set {
                this["OCRWhiteList"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int PageCountSeparation {
            get {
                return ((int)(this["PageCountSeparation"]));
            }
            set {
                this["PageCountSeparation"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool RemoveBarcodePage {
            get {
                return ((bool)(this["RemoveBarcodePage"]));
            }
            set {
                this["RemoveBarcodePage"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool RemoveBlankPages {
            get {
                return ((bool)(this["RemoveBlankPages"]));
            }
            set {
                this["RemoveBlankPages"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ShowScannerUI {
            get {
                return ((bool)(this["ShowScannerUI"]));
            }
            set {
                this["ShowScannerUI"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool UsePreferences {
            get {
                return ((bool)(this["UsePreferences"]));
            }
            set {
                this["UsePreferences"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int WIAAutoDeskew {
            get {
                return ((int)(this["WIAAutoDeskew"]));
            }
            set {
                this["WIAAutoDeskew"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public int WIACurrentIntent {
            get {
                return ((int)(this["WIACurrentIntent"]));
            }
            set {
                this["WIACurrentIntent"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int WIAHandlingSelect {
            get {
                return ((int)(this["WIAHandlingSelect"]));
            }
            set {
                this["WIAHandlingSelect"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int WIAPageSize {
            get {
                return ((int)(this["WIAPageSize"]));
            }
            set {
                this["WIAPageSize"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("200")]
        public int WIAResolution {
            get {
                return ((int)(this["WIAResolution"]));
            }
            set {
                this["WIAResolution"] = value;
            }
        }
    }
}
