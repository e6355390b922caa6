/*
 * Contract for the selection step that lists records for a master record. Init takes the
 * predecessor step, the master record, a Stack of tables (the table pushed last is popped first)
 * and optional child records, which default to null. Records holds the IRecordSelection rows and
 * SelectedRecord holds the chosen one. The create, focus and refresh commands act on this step,
 * and as an IRecordCreator it also feeds ICreateRecordCommand.
 */
namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
    using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;

    /// <summary>
    /// Combines ISelectionStep, IRecordCreator and IFocusable, so one object serves as step,
    /// record-creation source and focus target.
    /// </summary>
    public interface IRecordSelectionStep<Tgi, Tsc, Tic> : ISelectionStep, INotifierOld, IRecordCreator<Tgi, Tsc, Tic>, IFocusable
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        // Events:------------------

        event EventHandler SelectionChanged;

        // Fields:------------------
        IContextFactory<Tgi, Tsc, Tic> ContextFactory { get; set; }

        ObservableCollection<IRecordSelection<Tgi>> Records { get; }

        ICreateRecordCommand<Tgi, Tsc, Tic> CreateRecordCommand { get; }
        IFocusRecordCommand FocusRecordCommand { get; }
        IRelayCommand RefreshCommand { get; }

        IAddInSettings Settings { get; set; }
        /// <summary>
        /// ClassicView has type IStepComposer, the same type that IContextFactory's creation
        /// methods take as classicView.
        /// </summary>
        IStepComposer ClassicView { get; set; }

        ISessionProvider SessionProvider { get; set; }

        // Synchronizing calls from background worker thread into UI thread:
        IDispatcherService DispatcherService { get; set; }

        /// <summary>
        /// HasRecords is settable and HasNoRecords is get-only; IsLoading and IsNotLoading below
        /// follow the same pattern.
        /// </summary>
        bool HasRecords { get; set; }
        bool HasNoRecords { get; }

        bool IsLoading { get; set; }
        bool IsNotLoading { get; }
        bool CanStartArchiving { get; set; }

        string SelectedRecordPrefix { get; }
        string SelectedRecordText { get; }
        IRecordSelection<Tgi> SelectedRecord { get; set; }

        // Methods:-------------------

        void Init(
            ISelectionStep predecessor,
            IRecordInfo<Tgi> masterRecord,
            Stack<ITableInfo<Tsc, Tic>> tableStack, 
            IList<IRecordInfo<Tgi>> childRecords = null);

        System.Threading.Tasks.Task RefreshAsync();

        /// <summary>
        /// afterFilling defaults to false, so SynthesizeArchivingProcessor() and
        /// SynthesizeArchivingProcessor(true) are the two call forms.
        /// </summary>
        void SynthesizeArchivingProcessor(bool afterFilling = false);

        System.Threading.Tasks.Task SyncAsync();
    }
}
