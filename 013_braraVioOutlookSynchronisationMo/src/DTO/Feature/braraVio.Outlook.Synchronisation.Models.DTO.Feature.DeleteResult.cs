using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Feature
{
    /// <inheritdoc />
    internal class DeleteResult : IDeleteResult
    {
        /// <inheritdoc />
        public bool OldFeatureDeleted { get; set; }

        /// <inheritdoc />
        public int OldFeatureNotFound { get; set; }

        /// <inheritdoc />
        public bool NewFeatureExists { get; set; }
    }
}
