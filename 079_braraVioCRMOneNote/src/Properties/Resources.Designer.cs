// The OneNote page templates (Resources.resx beside this file), which the project named but did
// not hold: page XML with placeholders that DbRepository fills with string.Format.
namespace braraVio.CRM.OneNote.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
            => resourceMan ?? (resourceMan = new global::System.Resources.ResourceManager("braraVio.CRM.OneNote.Properties.Resources", typeof(Resources).Assembly));

        internal static string OneNoteXmlPage => ResourceManager.GetString("OneNoteXmlPage");
        internal static string OneNoteEmptyXmlPage => ResourceManager.GetString("OneNoteEmptyXmlPage");
        internal static string OneNoteUpdateXmlPage => ResourceManager.GetString("OneNoteUpdateXmlPage");
        internal static string EmptyXmlPart => ResourceManager.GetString("EmptyXmlPart");
        internal static string ContactXmlPart => ResourceManager.GetString("ContactXmlPart");
        internal static string ActivityXmlPart => ResourceManager.GetString("ActivityXmlPart");
    }
}
