using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook
{
    /// <summary>
    /// A CRM mail template: its lines may hold %%expressions%% that the mail builder evaluates.
    /// </summary>
    public interface IEmailTemplate
    {
        List<string> Sender { get; set; }
        List<string> Subject { get; set; }
        List<string> Recipients { get; set; }
        List<string> CCs { get; set; }
        List<string> BCCs { get; set; }
        List<string> Body { get; set; }
        List<string> Signature { get; set; }
        List<string> Attachments { get; set; }
        BodyType Type { get; set; }
        string TemplatePath { get; set; }
    }
}
