/*
 * Comparer of object-array rows for contacts; it adds no members.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers
{
    public interface IOlContactComparer : IBaseObjectArrayComparer<object[]>
    {
    }
}
