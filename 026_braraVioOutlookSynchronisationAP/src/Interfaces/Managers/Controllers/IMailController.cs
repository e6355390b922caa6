using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Controllers
{
    /// <summary>
    /// Creates a mail in Outlook from a template and stores it in the CRM when it is sent or closed.
    /// </summary>
    public interface IMailController
    {
        void Init(IMailBuilder mailBuilder, IDatabaseProvider orgDbProvider);
        void CreateMail(IEmailTemplate template, bool sendAsap = false);
    }
}
