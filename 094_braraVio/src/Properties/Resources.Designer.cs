// The add-in's resources (Resources.resx beside this file): the ribbon XML, the page XML templates
// and the button images, which its project named but did not hold.
namespace braraVio.CRM.OneNote.AddIn.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
            => resourceMan ?? (resourceMan = new global::System.Resources.ResourceManager("braraVio.CRM.OneNote.AddIn.Properties.Resources", typeof(Resources).Assembly));

        internal static string Ribbon => ResourceManager.GetString("Ribbon");
        internal static string OneNoteUpdateXmlPage => ResourceManager.GetString("OneNoteUpdateXmlPage");
        internal static string OneNoteXmlTaskTag => ResourceManager.GetString("OneNoteXmlTaskTag");
        internal static string OneNoteXmlTaskCheckOff => ResourceManager.GetString("OneNoteXmlTaskCheckOff");
        internal static global::System.Drawing.Bitmap new_new48 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("new_new48");
        internal static global::System.Drawing.Bitmap current_new48 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("current_new48");
        internal static global::System.Drawing.Bitmap current_current48 => (global::System.Drawing.Bitmap)ResourceManager.GetObject("current_current48");
        internal static global::System.Drawing.Bitmap info => (global::System.Drawing.Bitmap)ResourceManager.GetObject("info");
    }
}
