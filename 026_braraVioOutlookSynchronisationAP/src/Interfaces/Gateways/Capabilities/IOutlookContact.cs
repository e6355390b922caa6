/*
 * Joins the IFileable, ICreator and IDisposable contracts over an Outlook ContactItem.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    public interface IOutlookContact : IFileable, ICreator<IOutlookContact, ContactItem>, System.IDisposable
    {
    }
}
