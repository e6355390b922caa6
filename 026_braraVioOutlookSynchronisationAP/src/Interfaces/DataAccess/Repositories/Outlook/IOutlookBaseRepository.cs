using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook
{
    /// <summary>
    /// The Outlook application and the folders the sync works on.
    /// </summary>
    public interface IOutlookBaseRepository
    {
        IOlFolderData OlFolderData { get; set; }
        Application Application { get; set; }
        int Counter { get; set; }
    }
}
