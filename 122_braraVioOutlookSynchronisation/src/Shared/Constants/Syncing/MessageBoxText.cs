/// <summary>
/// A constant class containing string constants for <see cref="System.Windows.MessageBox"/>.
/// </summary>
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Syncing
{
    /// <summary>
    /// Message box texts.
    /// </summary>
    public class MessageBoxText
    {
        /// <summary>
        /// The copyright of <see cref="Services.Modules.AboutModule"/>.
        /// </summary>
        public const string Copyright = "\r\n© braraVio GmbH. Alle Rechte vorbehalten.";
    }
}
