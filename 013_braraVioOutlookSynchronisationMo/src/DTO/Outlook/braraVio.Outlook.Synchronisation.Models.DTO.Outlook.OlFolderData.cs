using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders;
using OlInterop = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Outlook
{
    /// <inheritdoc />
    internal class OlFolderData : IOlFolderData
    {
        /// <inheritdoc />
        public OlInterop.Folder ContactsTarget { get; set; }

        /// <inheritdoc />
        public OlInterop.Folder AppointmentsTarget { get; set; }
    }
}
