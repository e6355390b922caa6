namespace braraVio.CRM.Attributes.Resources.Localization {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.CRM.Attributes.Resources.Localization.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string Info_Address {
            get {
                return ResourceManager.GetString("Info_Address", resourceCulture);
            }
        }
        
        internal static string Info_AddressAttributeSets {
            get {
                return ResourceManager.GetString("Info_AddressAttributeSets", resourceCulture);
            }
        }
        
        internal static string Info_Contact {
            get {
                return ResourceManager.GetString("Info_Contact", resourceCulture);
            }
        }
        
        internal static string Info_ContactAttributeSets {
            get {
                return ResourceManager.GetString("Info_ContactAttributeSets", resourceCulture);
            }
        }
        
        internal static string SetName_AllAttributes {
            get {
                return ResourceManager.GetString("SetName_AllAttributes", resourceCulture);
            }
        }
        
        internal static string SetName_NewSet {
            get {
                return ResourceManager.GetString("SetName_NewSet", resourceCulture);
            }
        }
    }
}
