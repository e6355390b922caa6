namespace braraVio.Launcher.Contracts.Constants
{
    /// <summary>
    /// Defines the application identity constants for the braraVio Launcher.
    /// </summary>
    public class AppIdentity
    {
        /// <summary>
        /// The display name of the application.
        /// </summary>
        public const string AppName = "braraVio Launcher";
        /// <summary>
        /// The Windows Registry ProgID for the braraVio Launcher application.
        /// </summary>
        public const string ProgId = "braraVio.Data.Application";
    }
}
