/*
 * Fields of OlAppointmentItem: the activity and appointment-item repositories, the Outlook
 * repository and an appointment comparer, plus the semaphore that concurrent retrievals share.
 */
using System.Threading;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;

namespace braraVio.Outlook.Synchronisation.Gateways.Selections
{
    internal partial class OlAppointmentItem
    {
        /// <summary>
        /// All four are readonly, so only a constructor can assign them, and they stay fixed
        /// afterwards.
        /// </summary>
        private readonly IOrgActivityRepository _activityRepository;
        private readonly IOlAppointmentItemRepository _olAppointmentItemRepository;
        private readonly IOutlookRepository _outlookRepository;
        private readonly IOlAppointmentComparer _comparer;

        /// <summary>
        /// Serialises the appends to Records and OlItems of concurrent retrievals.
        /// </summary>
        private readonly SemaphoreSlim _semaphore;
    }
}
