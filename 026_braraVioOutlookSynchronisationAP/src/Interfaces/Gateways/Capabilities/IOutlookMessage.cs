/*
 * Joins the IFileable, ICreator, IDeletable and IDisposable contracts over an Outlook MailItem.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    public interface IOutlookMessage : IFileable, ICreator<IOutlookMessage, MailItem>, IDeletable, System.IDisposable
    {
    }
}
