/*
 * Joins the IFileable, ICreator, IDeletable and IDisposable contracts over an Outlook ReportItem.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    public interface IOutlookReport : IFileable, ICreator<IOutlookReport, ReportItem>, IDeletable, System.IDisposable
    {
    }
}
