using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Outlook
{
    /// <inheritdoc />
    public sealed class Document : IDocument
    {
        /// <inheritdoc />
        public string Filename { get; set; }

        /// <inheritdoc />
        public byte[] Bytes { get; set; }
    }
}
