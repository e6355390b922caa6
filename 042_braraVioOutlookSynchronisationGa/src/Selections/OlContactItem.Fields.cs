/*
 * Fields of OlContactItem: the feature and contact-item repositories, the Outlook repository and a
 * contact comparer, plus the semaphore that concurrent retrievals share.
 */
using System.Threading;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections;

internal partial class OlContactItem
{
    /// <summary>
    /// Readonly, so only a constructor can assign these four.
    /// </summary>
    private readonly IOrgFeatureRepository _featureRepository;
    private readonly IOlContactItemRepository _contactItemRepository;
    private readonly IOutlookRepository _outlookRepository;
    private readonly IOlContactComparer _comparer;

    /// <summary>
    /// Serialises the appends to Records and OlItems of concurrent retrievals.
    /// </summary>
    private readonly SemaphoreSlim _semaphore;
}
