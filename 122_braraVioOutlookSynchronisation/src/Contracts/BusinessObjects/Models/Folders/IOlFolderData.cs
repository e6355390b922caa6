/*
 * Holds the Outlook target folders for contacts and for appointments, each settable.
 */
namespace braraVio.Outlook.Synchronisation.Contracts.BusinessObjects.Models.Folders
{
    public interface IOlFolderData
    {
        Microsoft.Office.Interop.Outlook.Folder ContactsTarget { get; set; }
        Microsoft.Office.Interop.Outlook.Folder AppointmentsTarget { get; set; }
    }
}
