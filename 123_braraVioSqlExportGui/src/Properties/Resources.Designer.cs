// The program's texts (Resources.resx), as the view model reads them.
namespace braraVio.SqlExport.Gui.Properties {
    
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("braraVio.SqlExport.Gui.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string Error_BadCredentials {
            get {
                return ResourceManager.GetString("Error_BadCredentials", resourceCulture);
            }
        }
        
        public static string Error_CantOpenOdbFile {
            get {
                return ResourceManager.GetString("Error_CantOpenOdbFile", resourceCulture);
            }
        }
        
        public static string Error_FileNotFound {
            get {
                return ResourceManager.GetString("Error_FileNotFound", resourceCulture);
            }
        }
        
        public static string Error_OldServerVersion {
            get {
                return ResourceManager.GetString("Error_OldServerVersion", resourceCulture);
            }
        }
        
        public static string Error_OpenOdbFileFailed {
            get {
                return ResourceManager.GetString("Error_OpenOdbFileFailed", resourceCulture);
            }
        }
        
        public static string Text_AssigningPassword {
            get {
                return ResourceManager.GetString("Text_AssigningPassword", resourceCulture);
            }
        }
        
        public static string Text_AssigningPasswordFinished {
            get {
                return ResourceManager.GetString("Text_AssigningPasswordFinished", resourceCulture);
            }
        }
        
        public static string Text_ConnectionSucceeded {
            get {
                return ResourceManager.GetString("Text_ConnectionSucceeded", resourceCulture);
            }
        }
        
        public static string Text_ErrorOccuredOnExport {
            get {
                return ResourceManager.GetString("Text_ErrorOccuredOnExport", resourceCulture);
            }
        }
        
        public static string Text_ExportSuccessful {
            get {
                return ResourceManager.GetString("Text_ExportSuccessful", resourceCulture);
            }
        }
        
        public static string Text_ExportingTables {
            get {
                return ResourceManager.GetString("Text_ExportingTables", resourceCulture);
            }
        }
        
        public static string Text_IncompleteOrInvalidParameters {
            get {
                return ResourceManager.GetString("Text_IncompleteOrInvalidParameters", resourceCulture);
            }
        }
        
        public static string Text_Initialized {
            get {
                return ResourceManager.GetString("Text_Initialized", resourceCulture);
            }
        }
        
        public static string Text_OperationCanceled {
            get {
                return ResourceManager.GetString("Text_OperationCanceled", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_1 {
            get {
                return ResourceManager.GetString("Text_PasswordError_1", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_2 {
            get {
                return ResourceManager.GetString("Text_PasswordError_2", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_Capitals {
            get {
                return ResourceManager.GetString("Text_PasswordError_Capitals", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_Comma {
            get {
                return ResourceManager.GetString("Text_PasswordError_Comma", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_Empty {
            get {
                return ResourceManager.GetString("Text_PasswordError_Empty", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_Numeric {
            get {
                return ResourceManager.GetString("Text_PasswordError_Numeric", resourceCulture);
            }
        }
        
        public static string Text_PasswordError_Symbols {
            get {
                return ResourceManager.GetString("Text_PasswordError_Symbols", resourceCulture);
            }
        }
        
        public static string Text_ProductVersion {
            get {
                return ResourceManager.GetString("Text_ProductVersion", resourceCulture);
            }
        }
        
        public static string Text_UserIsBeingCreated1 {
            get {
                return ResourceManager.GetString("Text_UserIsBeingCreated1", resourceCulture);
            }
        }
        
        public static string Text_Version {
            get {
                return ResourceManager.GetString("Text_Version", resourceCulture);
            }
        }
        
        public static string Title_Application {
            get {
                return ResourceManager.GetString("Title_Application", resourceCulture);
            }
        }
    }
}
