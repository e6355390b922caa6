/*
 * Fileable, disposable contract over an Outlook Attachment, with the same bases as
 * IOutlookAttachment but its own type.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files
{
    public interface IOlVCardAttachment : IFileable, ICreator<IOlVCardAttachment, Attachment>, System.IDisposable
    {
    }
}
