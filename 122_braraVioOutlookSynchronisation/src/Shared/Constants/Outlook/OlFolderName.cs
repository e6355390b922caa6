/// <summary>
/// A constant class containing outlook folder names.
/// </summary>
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Outlook
{
    /// <summary>
    /// Textual representations of the target outlook folder name.
    /// </summary>
    public class OlFolderName
    {
        /// <summary>
        /// Outlook user folder name.
        /// </summary>
        public const string BraraVio = "braraVio";
    }
}
