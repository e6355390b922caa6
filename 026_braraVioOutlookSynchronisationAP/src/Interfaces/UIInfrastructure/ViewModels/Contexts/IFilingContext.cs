/*
 * Central view-model contract of the filing pane. It holds the observable collections the UI binds
 * to (errors, selection steps, search categories, current search values and results), the current
 * FilingMode with get-only boolean views, connection and activity state, and the user's own
 * settings. Events announce changes of settings, mode, connection, activity, selected node, table
 * and item collection. ContextFactory produces ISelectionStep types, the element type of Steps.
 * InitializeAsync and the search, filing and synchronisation methods drive the actual work.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.BindableCollections.ObservableCollections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using System;
using System.Windows.Media.Animation;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts
{
    /* Generic interfaces retain implementing generic abstract class:
     * https://stackoverflow.com/a/19017001*/
    public interface IFilingContext<Tc, Tsc, Tic, Tgi, Ticce> : ISelectionObject, INotifierOld, IInitializable
        where Tc : class
        where Tsc : class
        where Tic : class
        where Tgi : class
        where Ticce : class
    {
        // Events:-----------

        event EventHandler SettingsChanged;
        event EventHandler ActivityStateChanged;
        event EventHandler ConnectionStateChanged;
        event EventHandler SelectedNodeChanged;
        /// <summary>
        /// The event argument is Ticce itself, the same type NotifyItemCollectionChanged accepts.
        /// </summary>
        event EventHandler<Ticce> ItemCollectionChanged;
        event EventHandler ModeChanged;
        event EventHandler TableChanged;

        // Fields:-----------

        ObservableCollection<IErrorContext> Errors { get; set; }
        ObservableCollection<ISelectionStep> Steps { get; set; }
        ObservableCollection<ISearchCategoryContext<Tc, Tsc, Tic, Tgi, Ticce>> SearchCategories { get; set; }

        /// <summary>
        /// IFastObservableCollection adds AddRange, so a batch of search values or results can be
        /// added in one call instead of item by item.
        /// </summary>
        IFastObservableCollection<string> CurrentSearchValues { get; set; }
        IFastObservableCollection<IRecordInfo<Tgi>> CurrentSearchResults { get; set; }

        IContextFactory<Tgi, Tsc, Tic> ContextFactory { get; }

        string ActiveTenant { get; set; }
        bool ShowActiveTenant { get; }

        /// <summary>
        /// The Is... and IsNot... flags below are get-only and come in positive and negative pairs,
        /// so a binding can use either one without a converter.
        /// </summary>
        FilingMode Mode { get; set; }
        bool IsSearchMode { get; }
        bool IsNotSearchMode { get; }
        bool IsDirectMode { get; }
        bool IsNotDirectMode { get; }
        bool IsDirecterMode { get; }
        bool IsNotDirecterMode { get; }

        // Filter as a visualized filter options in the frontend
        bool IsTenantFilterActive { get; set; }

        ActivityState ActivityState{ get; set; }
        bool IsInitialized { get; }
        /// <summary>
        /// IsConnected is settable while IsNotConnected is get-only; in the same way,
        /// IsElementSelected is settable and IsNoElementSelected is get-only.
        /// </summary>
        bool IsConnected { get; set; }
        bool IsNotConnected { get; }
        bool IsNoElementSelected { get; }
        bool IsElementSelected { get; set; }

        Storyboard FillingStoryBoard { get; set; }

        // Methods:-----------

        void OnActivityStateChanged();

        void OnModeChanged();

        void ResetMode();

        void SwitchToDirectMode();

        void ClearSteps();

        bool CheckValidConnection();

        /// <summary>
        /// An async counterpart to Initialize from IInitializable that takes an IExecutionTimer
        /// from the caller; IsInitialized is the get-only flag beside it.
        /// </summary>
        Task InitializeAsync(IExecutionTimer timer);

        /// <summary>
        /// Stores email directly as file.
        /// </summary>
        /// <param name="table"></param>
        void DirectStore(ITableInfo<Tsc, Tic> table);

        /// <summary>
        /// Starts the Outlook synchronisation process.
        /// Watch how you execute this in same thread conext as this object, because it can freeze the main thread?!
        /// </summary>
        /// <param name="syncable"></param>
        /// <returns> <see cref="Task{TResult}"/></returns>
        Task<object> OlSynchronizationProcAsync(ISyncable syncable);

        ITableInfo<Tsc, Tic> GetCurrentImportTable(string elementDataType, string orgTableName);

        void DirectFile(ITableInfo<Tsc, Tic> table);
        void Refresh();
        void OnSelectedNodeChanged(EventArgs e);
        /// <summary>
        /// Both parameters are optional, with defaults of null for isShowRecordsForAllTenants and
        /// false for isSetInitialValue, so MatchActiveTenant() with no arguments is a valid call.
        /// </summary>
        void MatchActiveTenant(bool? isShowRecordsForAllTenants = default(bool?), bool isSetInitialValue = false);

        void VisualizeSearchResults(IEnumerable<IRecordInfo<Tgi>> matches, IEnumerable<IFileable> elements);
        void FocusRecord(IRecordInfo<Tgi> record);
        void NotifyItemCollectionChanged(Ticce e);
        void RestoreSettings();
        void StoreSettings();

        bool ShowHiddenRecords { get; set; }

        // Own settings:
        bool DeleteAfterArchiving { get; set; } 
        /// <summary>
        /// bool? lets this setting stay unset (null) as well as hold true or false.
        /// </summary>
        bool? StoreMessageAsDocument { get; set; }
        bool IsAutoPositionEnabled { get; set; }
    }
}
