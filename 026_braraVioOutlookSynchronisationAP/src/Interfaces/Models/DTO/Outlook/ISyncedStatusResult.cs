/*
 * Whether an item is synced, plus a Confirmed state that may be null.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook
{
    public interface ISyncedStatusResult
    {
        bool Synced { get; set; }
        bool? Confirmed { get; set; }
    }
}
