using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;

namespace braraVio.Outlook.Synchronisation.Models.Config.Settings
{
    /// <inheritdoc />
    public class AddInSettings : IAddInSettings
    {
        /// <inheritdoc />
        public bool DeleteAfterArchiving { get; set; }
        
        /// <inheritdoc />
        public bool IsAutoPositionEnabled { get; set; }

        /// <inheritdoc />
        public bool? StoreMessageAsDocument { get; set; }

        /// <inheritdoc />
        public bool ShowHiddenRecords { get; set; }
    }
}
