/*
 * Joins IFileable, ICreator and IDisposable over an Outlook TaskItem, without IDeletable.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    public interface IOutlookTask : IFileable, ICreator<IOutlookTask, TaskItem>, System.IDisposable
    {
    }
}
