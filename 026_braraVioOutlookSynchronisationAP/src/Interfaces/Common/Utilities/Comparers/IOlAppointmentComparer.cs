/*
 * Comparer of object-array rows for appointments; it adds no members.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers
{
    public interface IOlAppointmentComparer : IBaseObjectArrayComparer<object[]>
    {
    }
}
