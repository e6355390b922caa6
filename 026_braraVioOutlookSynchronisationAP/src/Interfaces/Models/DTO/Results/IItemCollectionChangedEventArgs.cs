/*
 * Event data that holds only the CollectionChangeOperation of an item collection change.
 */
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results
{
    public interface IItemCollectionChangedEventArgs
    {
        CollectionChangeOperation Operation { get; }
    }
}
