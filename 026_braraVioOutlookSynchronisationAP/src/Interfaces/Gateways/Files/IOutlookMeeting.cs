/*
 * Joins IFileable, ICreator and IDisposable over an Outlook MeetingItem and, unlike messages, has
 * no IDeletable.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files
{
    public interface IOutlookMeeting : IFileable, ICreator<IOutlookMeeting, MeetingItem>, System.IDisposable
    {
    }
}
