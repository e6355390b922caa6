using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections
{
    /// <summary>
    /// The two sides of a sync as rows of objects: CRM records and Outlook items.
    /// </summary>
    public interface IOlItem
    {
        IEnumerable<object[]> Records { get; set; }
        IEnumerable<object[]> OlItems { get; set; }
        SyncingType SynchronizationType { get; set; }
        string DataType { get; set; }
    }
}
