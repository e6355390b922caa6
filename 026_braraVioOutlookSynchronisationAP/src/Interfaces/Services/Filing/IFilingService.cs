/*
 * Files into CRM records through a blueprint and observers, syncs an ISyncable, and raises
 * ArchivingCompleted.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing
{
    /// <summary>
    /// Files Outlook elements into CRM records and synchronises Outlook items with CRM tables.
    /// </summary>
    public interface IFilingService<Tsc, Tic>
        where Tsc : class
        where Tic : class
    {
        event EventHandler ArchivingCompleted;
        /// <summary>
        /// Tsc and Tic come in through this method, because the blueprint's Table is an
        /// ITableInfo&lt;Tsc, Tic&gt;.
        /// </summary>
        Task OrgSynchronizationProc(IBlueprint<Tsc, Tic> blueprint, IEnumerable<IFilingObserver> observers);
        /// <summary>
        /// Takes any ISyncable, such as the contact, task or appointment sync.
        /// </summary>
        Task OlSynchronizationProc(ISyncable syncable);
    }
}
