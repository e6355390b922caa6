namespace braraVio.Components.HTMLEMails.GUI.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator"+
        ""+"", "15.9.0.0")]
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
        public double SerialMailDialog_WindowTop {
            get {
                return ((double)(this["SerialMailDialog_WindowTop"]));
            }
            set {
                this["SerialMailDialog_WindowTop"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double SerialMailDialog_WindowLeft {
            get {
                return ((double)(this["SerialMailDialog_WindowLeft"]));
            }
            set {
                this["SerialMailDialog_WindowLeft"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("530")]
        public double SerialMailDialog_WindowWidth {
            get {
                return ((double)(this["SerialMailDialog_WindowWidth"]));
            }
            set {
                this["SerialMailDialog_WindowWidth"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("700")]
        public double SerialMailDialog_WindowHeight {
            get {
                return ((double)(this["SerialMailDialog_WindowHeight"]));
            }
            set {
                this["SerialMailDialog_WindowHeight"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Normal")]
        public string SerialMailDialog_WindowState {
            get {
                return ((string)(this["SerialMailDialog_WindowState"]));
            }
            set {
                this["SerialMailDialog_WindowState"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Reload")]
        public string SettingReload {
            get {
                return ((string)(this["SettingReload"]));
            }
            set {
                this["SettingReload"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double AlternativeTemplateViewer_WindowTop {
            get {
                return ((double)(this["AlternativeTemplateViewer_WindowTop"]));
            }
            set {
                this["AlternativeTemplateViewer_WindowTop"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double AlternativeTemplateViewer_WindowLeft {
            get {
                return ((double)(this["AlternativeTemplateViewer_WindowLeft"]));
            }
            set {
                this["AlternativeTemplateViewer_WindowLeft"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1000")]
        public double AlternativeTemplateViewer_WindowWidth {
            get {
                return ((double)(this["AlternativeTemplateViewer_WindowWidth"]));
            }
            set {
                this["AlternativeTemplateViewer_WindowWidth"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("800")]
        public double AlternativeTemplateViewer_WindowHeight {
            get {
                return ((double)(this["AlternativeTemplateViewer_WindowHeight"]));
            }
            set {
                this["AlternativeTemplateViewer_WindowHeight"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Normal")]
        public string AlternativeTemplateViewer_WindowState {
            get {
                return ((string)(this["AlternativeTemplateViewer_WindowState"]));
            }
            set {
                this["AlternativeTemplateViewer_WindowState"] = value;
            }
        }
    }
}
