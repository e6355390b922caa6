namespace braraVio.Data.Public.Properties {
    /// <summary>A strongly-typed resource class, for looking up localized strings, etc.</summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;
        internal Resources() { }
        internal static global::System.Resources.ResourceManager ResourceManager =>
            resourceMan ??= new global::System.Resources.ResourceManager("braraVio.Data.Public.Properties.Resources", typeof(Resources).Assembly);
        internal static global::System.Globalization.CultureInfo Culture { get => resourceCulture; set => resourceCulture = value; }
        internal static string Exception_DuplicateEntry => ResourceManager.GetString("Exception_DuplicateEntry", resourceCulture);
        internal static string Exception_DuplicateEntryWithId => ResourceManager.GetString("Exception_DuplicateEntryWithId", resourceCulture);
        internal static string Exception_EmptyKeyOnType => ResourceManager.GetString("Exception_EmptyKeyOnType", resourceCulture);
        internal static string Exception_PropertyNotFound => ResourceManager.GetString("Exception_PropertyNotFound", resourceCulture);
        internal static string Exception_PropertyNotFoundOnType => ResourceManager.GetString("Exception_PropertyNotFoundOnType", resourceCulture);
        internal static string Exception_UnexpectedError => ResourceManager.GetString("Exception_UnexpectedError", resourceCulture);
        internal static string Exception_UnexpectedErrorWithMessage => ResourceManager.GetString("Exception_UnexpectedErrorWithMessage", resourceCulture);
    }
}
