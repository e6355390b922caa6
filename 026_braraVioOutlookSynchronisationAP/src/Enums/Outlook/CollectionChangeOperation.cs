/*
 * Kinds of change to a collection: adding an item, removing an item, or clearing all items.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    public enum CollectionChangeOperation
    {
        Add,
        Remove,
        Clear,
    }
}
