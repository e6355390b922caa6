using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Outlook
{
    /// <inheritdoc />
    internal class SyncedStatusResult : ISyncedStatusResult
    {
        /// <inheritdoc />
        public bool Synced { get; set; }

        /// <inheritdoc />
        public bool? Confirmed { get; set; }
    }
}
