namespace braraVio.OdbUtil.Properties
{
    /// <summary>A strongly-typed resource class for looking up localized strings.</summary>
    [global::System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCode]
    [global::System.Runtime.CompilerServices.CompilerGenerated]
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager =>
            resourceMan ?? (resourceMan = new global::System.Resources.ResourceManager("braraVio.OdbUtil.Properties.Resources", typeof(Resources).Assembly));

        internal static global::System.Globalization.CultureInfo Culture { get; set; }

        internal static string AccessDeniedFormat => ResourceManager.GetString("AccessDeniedFormat", Culture);
        internal static string FileNotFoundFormat => ResourceManager.GetString("FileNotFoundFormat", Culture);
        internal static string PropertyChanged => ResourceManager.GetString("PropertyChanged", Culture);
        internal static string PropertyCreated => ResourceManager.GetString("PropertyCreated", Culture);
        internal static string String_Done => ResourceManager.GetString("String_Done", Culture);
    }
}
