namespace braraVio.Version.Information.Properties {
    
    
    /// <summary>
    /// The window's texts: the tool's title, the column headers and the states of a component.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.Version.Information.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string Title_VersionInformation {
            get {
                return ResourceManager.GetString("Title_VersionInformation", resourceCulture);
            }
        }

        internal static string String_NotRegistered {
            get {
                return ResourceManager.GetString("String_NotRegistered", resourceCulture);
            }
        }

        internal static string String_FileNotFound {
            get {
                return ResourceManager.GetString("String_FileNotFound", resourceCulture);
            }
        }

        internal static string String_ErrorGettingFileInformation {
            get {
                return ResourceManager.GetString("String_ErrorGettingFileInformation", resourceCulture);
            }
        }

        internal static string Column_Module {
            get {
                return ResourceManager.GetString("Column_Module", resourceCulture);
            }
        }

        internal static string Column_Version {
            get {
                return ResourceManager.GetString("Column_Version", resourceCulture);
            }
        }

        internal static string Column_Date {
            get {
                return ResourceManager.GetString("Column_Date", resourceCulture);
            }
        }

        internal static string Column_Path {
            get {
                return ResourceManager.GetString("Column_Path", resourceCulture);
            }
        }
    }
}
