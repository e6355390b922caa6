using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders
{
    /// <summary>
    /// Fills an Outlook mail from a CRM mail template, evaluated on a database.
    /// </summary>
    public interface IMailBuilder
    {
        void Init(Database db);
        void BuildMail(IEmailTemplate template, MailItem mail, bool displayAttachmentWarnings);
    }
}
