namespace braraVio.Components.MailViewer.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double LimiMailPreview_WindowTop {
            get {
                return ((double)(this["LimiMailPreview_WindowTop"]));
            }
            set {
                this["LimiMailPreview_WindowTop"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double LimiMailPreview_WindowLeft {
            get {
                return ((double)(this["LimiMailPreview_WindowLeft"]));
            }
            set {
                this["LimiMailPreview_WindowLeft"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1000")]
        public double LimiMailPreview_WindowWidth {
            get {
                return ((double)(this["LimiMailPreview_WindowWidth"]));
            }
            set {
                this["LimiMailPreview_WindowWidth"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("800")]
        public double LimiMailPreview_WindowHeight {
            get {
                return ((double)(this["LimiMailPreview_WindowHeight"]));
            }
            set {
                this["LimiMailPreview_WindowHeight"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Normal")]
        public string LimiMailPreview_WindowState {
            get {
                return ((string)(this["LimiMailPreview_WindowState"]));
            }
            set {
                this["LimiMailPreview_WindowState"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SettingReload")]
        public string SettingReload {
            get {
                return ((string)(this["SettingReload"]));
            }
            set {
                this["SettingReload"] = value;
            }
        }
    }
}
