/*
 * Gives the Outlook repositories shared settable state: the Outlook application, the contact and
 * appointment target folders, and an int counter.
 */
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Folders;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Contracts.DataAccess.Repositories.Outlook
{
    public interface IOutlookBaseRepository
    {
        IOlFolderData OlFolderData { get; set; }
        Application Application { get; set; }
        int Counter { get; set; }
    }
}
