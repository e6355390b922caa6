namespace braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties {
    
    
    // The project's strongly typed resources: the menu and button images that the control's code
    // uses (blank placeholders in Resources.resx).
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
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
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.AddOns.Dms.DirectScan.GuiLibrary.Properties.Resources", typeof(Resources).Assembly);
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
        
        internal static global::System.Drawing.Bitmap Cancel => (global::System.Drawing.Bitmap)ResourceManager.GetObject("Cancel", resourceCulture);
        
        internal static global::System.Drawing.Bitmap leer2 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("leer2", resourceCulture);
        
        internal static global::System.Drawing.Bitmap orgScan2009Open => (global::System.Drawing.Bitmap)ResourceManager.GetObject("orgScan2009Open", resourceCulture);
        
        internal static global::System.Drawing.Bitmap radiobutton2 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("radiobutton2", resourceCulture);
        
        internal static global::System.Drawing.Bitmap right90 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("right90", resourceCulture);
        
        internal static global::System.Drawing.Bitmap SpeichernInOrg256 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("SpeichernInOrg256", resourceCulture);
    }
}
