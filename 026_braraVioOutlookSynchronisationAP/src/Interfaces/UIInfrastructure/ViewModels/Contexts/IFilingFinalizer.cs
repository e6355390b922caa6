/*
 * Contract for the step that IContextFactory.CreateArchivingProcessor builds after a predecessor
 * step, and which carries out filing for a chosen master record and table. Init takes the previous
 * ISelectionStep, the master record and the target table. The injected filing service, dispatcher,
 * table provider, session provider and selection sources do the work. Observers is an observable
 * collection of IFilingObserver, each tied to one IFileable through its own Init.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    /// <summary>
    /// Both this finalizer and each IFilingObserver it collects are IDisposable.
    /// </summary>
    public interface IFilingFinalizer<Tgi, Tsc, Tic> : ISelectionStep, INotifierOld, IDisposable
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // === Props: ======================================================
        IEnumerable<IElementSelectionSource> SelectionSources { get; set; }
        IFilingService<Tsc, Tic> ArchivingService { get; set; }

        // Synchronizing calls from background worker thread into UI thread:
        IDispatcherService DispatcherService { get; set; }
        IStructuredTableProvider<Tsc, Tic> StructuredTableProvider { get; set; }
        // To manage session numbers when IoP is used/Cashing data-access-proxy:
        ISessionProvider SessionProvider { get; set; }


        ObservableCollection<IFilingObserver> Observers { get; set; }

        /// <summary>
        /// FilingCommand and SynchronizationProcCommand are both IRelayCommands, so their owner can
        /// refresh the enabled state of bound controls through RaiseCanExecuteChanged.
        /// </summary>
        IRelayCommand FilingCommand { get; set; }
        IRelayCommand SynchronizationProcCommand { get; set; }

        string StateDescription { get; set; }

        /// <summary>
        /// IsCompleted and CanArchive are settable flags, while HasSelection and MasterRecord below
        /// are get-only.
        /// </summary>
        bool IsCompleted { get; set; }
        bool CanArchive { get; set; }
        bool HasSelection { get; }
        IRecordInfo<Tgi> MasterRecord { get; }

        // === Methods: ====================================================
        void Init(ISelectionStep predecessor, IRecordInfo<Tgi> masterRecord, ITableInfo<Tsc, Tic> table);
        void OnCreated();

        /// <summary>
        /// Takes an ISyncable, the same argument that IFilingContext.OlSynchronizationProcAsync
        /// receives.
        /// </summary>
        System.Threading.Tasks.Task OnOlSynchronizationProc(ISyncable syncable);
    }
}
