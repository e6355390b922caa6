using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Managers.Controllers
{
    /// <summary>
    /// Creates the mail from the template in Outlook and listens to it: when it is sent or closed,
    /// the other half of this class stores it in the CRM record.
    /// </summary>
    internal sealed partial class MailController
    {
        private IMailBuilder _mailBuilder;

        public void CreateMail(IEmailTemplate template, bool sendAsap = false)
        {
            _mailWasSent = false;
            _olMailItem = (MailItem)_olApplication.CreateItem(OlItemType.olMailItem);
            ((ItemEvents_10_Event)_olMailItem).Send += OnSend;
            ((ItemEvents_10_Event)_olMailItem).Close += OnClose;

            // Warnings about missing attachments are shown only to a user who sees the mail.
            _mailBuilder.BuildMail(template, _olMailItem, !sendAsap);

            if (sendAsap)
            {
                ((_MailItem)_olMailItem).Send();
            }
            else
            {
                _olMailItem.Display(false);
            }
        }
    }
}
