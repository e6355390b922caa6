/*
 * Outlook folder name for braraVio; any lookup of this folder by name depends on this exact
 * spelling.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class OlFolderName
    {
        public const string BraraVio = "braraVio";
    }
}
