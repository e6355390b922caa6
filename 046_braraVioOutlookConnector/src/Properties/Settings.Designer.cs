namespace braraVio.Outlook.Connector.Properties {
    
    
    /// <summary>
    /// The add-in's user settings: the filing options of the ribbon and the width of the task pane
    /// (ThisAddIn.LoadSettings/SaveSettings).
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SelectFirstMatch {
            get {
                return ((bool)(this["SelectFirstMatch"]));
            }
            set {
                this["SelectFirstMatch"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DeleteAfterFiling {
            get {
                return ((bool)(this["DeleteAfterFiling"]));
            }
            set {
                this["DeleteAfterFiling"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ShowHiddenRecords {
            get {
                return ((bool)(this["ShowHiddenRecords"]));
            }
            set {
                this["ShowHiddenRecords"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool StoreMessageAsDocument {
            get {
                return ((bool)(this["StoreMessageAsDocument"]));
            }
            set {
                this["StoreMessageAsDocument"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public int PaneWidth {
            get {
                return ((int)(this["PaneWidth"]));
            }
            set {
                this["PaneWidth"] = value;
            }
        }
    }
}
