/*
 * Carries one synchronisation selection: record and Outlook-item sequences of object arrays, the
 * syncing type, a data-type name, and a flag recording which side started.
 */
using SyncingType = braraVio.Outlook.Synchronisation.Shared.Enums.Syncing.SyncingType;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections
{
    public interface IOlItem
    {
        IEnumerable<object[]> Records { get; set; }
        IEnumerable<object[]> OlItems { get; set; }
        SyncingType SynchronizationType { get; set; }
        bool IsStartedSyncOnOutlook { get; set; }
        string DataType { get; set; }
    }
}
