using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders
{
    /// <summary>
    /// The Outlook folders that contacts and appointments are synchronised with.
    /// </summary>
    public interface IOlFolderData
    {
        Folder ContactsTarget { get; set; }
        Folder AppointmentsTarget { get; set; }
    }
}
