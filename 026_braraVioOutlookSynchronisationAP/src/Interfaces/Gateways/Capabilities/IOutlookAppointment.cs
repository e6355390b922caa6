/*
 * Appointment fileable that builds instances from an AppointmentItem and can be disposed.
 */
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    public interface IOutlookAppointment : IFileable, ICreator<IOutlookAppointment, AppointmentItem>, System.IDisposable
    {
    }
}
