/*
 * Holds two Outlook folder references, one named as the contacts target and one named as the
 * appointments target.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Folders;

namespace braraVio.Outlook.Synchronisation.BusinessObjects.Models.Folders
{
    internal class OlFolderData : IOlFolderData
    {
        public Folder ContactsTarget { get; set; }
        public Folder AppointmentsTarget { get; set; }
    }
}
