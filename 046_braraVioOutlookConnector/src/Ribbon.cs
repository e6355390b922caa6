/*
 * Supplies the Outlook ribbon for filing the selected Outlook item into a database table, either
 * by running a search in a task pane or by storing it directly. Office first calls GetCustomUI to
 * fetch ribbon XML from embedded resources, then OnRibbonLoad, and afterwards asks the label,
 * image, tip, enabled and pressed callbacks, all keyed by control id. Click handlers run on the
 * WPF dispatcher, check the connection, the selection's folder and whether the item is already
 * linked to a record, and then either call DirectStore or open the pane and run a search command.
 * The captured IRibbonUI and SynchronizationContext are shared state: filing-context events and
 * command CanExecuteChanged events invalidate controls through Post, so Office re-asks the
 * callbacks on the UI thread. The constructor registers all callbacks and subscriptions before
 * Office loads the ribbon, so invalidations raised before OnRibbonLoad are dropped.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Interop;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using stdole;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Connector.Properties;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Searches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.TextModule.ViewModel;
using Action = System.Action;
using Application = System.Windows.Application;
using Exception = System.Exception;
using MessageBox = System.Windows.MessageBox;
using OlBodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat;
using OlDefaultFolders = Microsoft.Office.Interop.Outlook.OlDefaultFolders;
using Table = braraVio.Interop.DbServer.Table;

namespace braraVio.Outlook.Connector;

[ComVisible(true)]
public partial class Ribbon : IRibbonExtensibility, IInitializable
{
    /// <summary>
    /// Every ribbon callback compares IRibbonControl.Id against these strings, so a control whose
    /// XML id is not listed here falls into each switch's default branch.
    /// </summary>
    private const string TabArchiveId = "archivetab";
    private const string GroupAssignmentsId = "assignmentsgroup";
    private const string GroupOptionsId = "optionsgroup";
    private const string GroupPositionId = "positiongroup";
    private const string GroupSearchId = "searchgroup";
    private const string GroupViewId = "viewgroup";
    private const string ButtonToggleViewId = "toggleviewbutton";
    private const string ButtonToggleDirectModeId = "toggledirectmodebutton";
    private const string ButtonShowHiddenRecordsId = "showhiddenrecordsbutton";
    private const string ButtonSelectFirstMatchId = "positionfirstelementbutton";
    private const string ButtonDeleteAfterFilingId = "deleteafterarchivingbutton";
    private const string ButtonStoreMessageAsDocumentId = "storemessageasdocumentbutton";
    private const string ButtonSearchSenderId = "searchsenderbutton";
    private const string ButtonSearchRecipientId = "searchrecipientbutton";
    private const string ButtonSearchSenderAndRecipientId = "searchbothbutton";
    private const string ButtonOrgPositionId = "orgpositionbutton";
    private const string ButtonDirectFillingId = "directfilling";
    private const string ButtonConnectionStateId = "connectionstate";
    private const string TextModuleID = "InsertTextModuleButton";
    /// <summary>
    /// Stays null until OnRibbonLoad runs; SafeInvalidate and SafeInvalidateControl use a
    /// null-conditional call, so invalidations requested earlier are silently dropped.
    /// </summary>
    private IRibbonUI? _ribbon;

    /// <summary>
    /// Holds the import table most recently looked up by DirectStore or HasImportTableSelected;
    /// HasImportTableSelected overwrites it even when the lookup returns null.
    /// </summary>
    private ITableInfo<SearchConfiguration, ImportConfiguration>? _table;

    /// <summary>
    /// UI-thread context captured in OnRibbonLoad; Post marshals ribbon invalidations through it,
    /// and while it is null they run inline on the calling thread.
    /// </summary>
    private SynchronizationContext? _ui;

    /// <summary>
    /// One-shot timer created lazily by DebouncedInvalidate and reused for every later burst of
    /// events.
    /// </summary>
    private System.Timers.Timer? _debounce;

    private readonly IInstanceFactory _factory;
    private readonly ISessionProvider _sessionProvider;

    /// <summary>
    /// Filing state shared with the task pane: GetPressed reads its flags, the click handlers
    /// change its mode, and its events drive ribbon invalidation.
    /// </summary>
    private readonly IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo,
        ItemCollectionChangedEventArgs> _filingContext;

    public ISearchSenderCommand SearchSenderCommand { get; private set; }
    public ISearchRecipientCommand SearchRecipientCommand { get; private set; }
    public IOrgPositionButtonEnableCommand OrgPositionButtonEnableCommand { get; private set; }
    public ISearchBothCommand SearchBothCommand { get; private set; }

    public IConnectionCommand ConnectionCommand { get; private set; }
    public IDirectFillingButtonEnableCommand DirectFillingButtonEnableCommand { get; private set; }
    public IDeleteAfterFilingButtonEnableCommand DeleteAfterFilingButtonEnableCommand { get; private set; }
    public ISelectFirstMatchButtonEnableCommand SelectFirstMatchButtonEnableCommand { get; private set; }
    public IShowHiddenRecordsButtonEnableCommand ShowHiddenRecordsButtonEnableCommand { get; private set; }
    public IStoreMessageAsDocumentButtonEnableCommand StoreMessageAsDocumentButtonEnableCommand { get; private set; }
    public IToggleDirectModeButtonEnableCommand ToggleDirectModeButtonEnableCommand { get; private set; }

    /// <summary>
    /// Only stores the injected services and then wires events; no ribbon exists yet, so nothing is
    /// invalidated here.
    /// </summary>
    public Ribbon(ISessionProvider sessionProvider, IFilingTaskPane filingPane,
        IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo,
            ItemCollectionChangedEventArgs> filingContext,
        ISearchSenderCommand searchSenderCommand,
        ISearchRecipientCommand searchRecipientCommand,
        IOrgPositionButtonEnableCommand orgPositionButtonEnableCommand,
        ISearchBothCommand searchBothCommand,
        IConnectionCommand connectionCommand,
        IElementSelectionSource selectionSource,
        IDirectFillingButtonEnableCommand directFillingButtonEnableCommand,
        IDeleteAfterFilingButtonEnableCommand deleteAfterFilingButtonEnableCommand,
        ISelectFirstMatchButtonEnableCommand selectFirstMatchButtonEnableCommand,
        IShowHiddenRecordsButtonEnableCommand showHiddenRecordsButtonEnableCommand,
        IStoreMessageAsDocumentButtonEnableCommand storeMessageAsDocumentButtonEnableCommand,
        IToggleDirectModeButtonEnableCommand toggleDirectModeButtonEnableCommand, IInstanceFactory factory)
    {
        _factory = factory;
        _sessionProvider = sessionProvider;
        _filingPane = filingPane;
        _filingContext = filingContext;
        _selectionSource = selectionSource;
        SearchSenderCommand = searchSenderCommand;
        SearchRecipientCommand = searchRecipientCommand;
        OrgPositionButtonEnableCommand = orgPositionButtonEnableCommand;
        SearchBothCommand = searchBothCommand;
        ConnectionCommand = connectionCommand;
        DirectFillingButtonEnableCommand = directFillingButtonEnableCommand;
        DeleteAfterFilingButtonEnableCommand = deleteAfterFilingButtonEnableCommand;
        SelectFirstMatchButtonEnableCommand = selectFirstMatchButtonEnableCommand;
        ShowHiddenRecordsButtonEnableCommand = showHiddenRecordsButtonEnableCommand;
        StoreMessageAsDocumentButtonEnableCommand = storeMessageAsDocumentButtonEnableCommand;
        ToggleDirectModeButtonEnableCommand = toggleDirectModeButtonEnableCommand;
        // The dictionary must exist before Initialize runs, because RegisterCommandCallbacks
        // writes the enabled predicates into it.
        GetEnabledCallbacks = new Dictionary<string, Func<bool>>();
        Initialize();
    }

    /// <summary>
    /// Maps a control id to a predicate that decides whether that control is enabled; read only by
    /// GetEnabled.
    /// </summary>
    private Dictionary<string, Func<bool>> GetEnabledCallbacks { get; set; }

    /// <summary>
    /// Office calls this once, on its UI thread, after loading the XML; the context captured here
    /// is what later lets timer and event threads post invalidations back to that thread.
    /// </summary>
    public void OnRibbonLoad(IRibbonUI ribbonUi)
    {
        try
        {
            _ribbon = ribbonUi;
            _ui = SynchronizationContext.Current;
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Any id not in this list, including TextModuleID and the group and tab ids, throws
    /// NotImplementedException.
    /// </summary>
    public string GetSuperTip(IRibbonControl control)
    {
        switch (control.Id)
        {
            case ButtonConnectionStateId:
                return ResourcesDecoder.TipConnectionStateButton;
            case ButtonToggleViewId:
                return ResourcesDecoder.TipToggleViewButton;
            case ButtonSearchSenderId:
                return ResourcesDecoder.TipSearchSenderButton;
            case ButtonSearchRecipientId:
                return ResourcesDecoder.TipSearchRecipientButton;
            case ButtonSearchSenderAndRecipientId:
                return ResourcesDecoder.TipSearchSenderAndRecipientButton;
            case ButtonOrgPositionId:
                return ResourcesDecoder.TipOrgPositionButton;
            case ButtonToggleDirectModeId:
                return ResourcesDecoder.TipToggleDirectModeButton;
            case ButtonDirectFillingId:
                return ResourcesDecoder.TipDirectFillingButton;
            case ButtonStoreMessageAsDocumentId:
                return ResourcesDecoder.TipStoreMessageAsDocumentButton;
            case ButtonDeleteAfterFilingId:
                return ResourcesDecoder.TipDeleteAfterFilingButton;
            case ButtonShowHiddenRecordsId:
                return ResourcesDecoder.TipShowHiddenRecordsButton;
            case ButtonSelectFirstMatchId:
                return ResourcesDecoder.TipSelectFirstMatchButton;
            default:
                throw new NotImplementedException(control.Id);
        }
    }

    /// <summary>
    /// Groups and the tab get labels here as well as buttons; any other id, including TextModuleID,
    /// throws.
    /// </summary>
    public string GetLabel(IRibbonControl control)
    {
        switch (control.Id)
        {
            case ButtonConnectionStateId:
                // The connection is checked live on every call, so the label only changes when the
                // control is invalidated and Office asks again.
                return _sessionProvider.CheckConnection()
                    ? ResourcesDecoder.ButtonIsConnected
                    : ResourcesDecoder.ButtonIsNotConnected;
            case ButtonToggleViewId:
                return ResourcesDecoder.LblButtonToggleView;
            case ButtonSearchSenderId:
                return ResourcesDecoder.LblButtonSearchSender;
            case ButtonSearchRecipientId:
                return ResourcesDecoder.LblButtonSearchRecipient;
            case ButtonSearchSenderAndRecipientId:
                return ResourcesDecoder.LblButtonSearchBoth;
            case ButtonOrgPositionId:
                return ResourcesDecoder.LblButtonOrgPosition;
            case ButtonToggleDirectModeId:
                return ResourcesDecoder.LblButtonToggleDirectMode;
            case ButtonDirectFillingId:
                return ResourcesDecoder.LblButtonDirectFilling;
            case ButtonStoreMessageAsDocumentId:
                return ResourcesDecoder.LblButtonStoreMessageAsDocument;
            case ButtonDeleteAfterFilingId:
                return ResourcesDecoder.LblButtonDeleteAfterFiling;
            case ButtonShowHiddenRecordsId:
                return ResourcesDecoder.LblButtonShowHiddenRecords;
            case ButtonSelectFirstMatchId:
                return ResourcesDecoder.LblButtonSelectFirstMatch;
            case GroupPositionId:
                return ResourcesDecoder.LblGroupPosition;
            case GroupSearchId:
                return ResourcesDecoder.LblGroupSearch;
            case GroupViewId:
                return ResourcesDecoder.LblGroupView;
            case GroupAssignmentsId:
                return ResourcesDecoder.LblGroupAssignments;
            case GroupOptionsId:
                return ResourcesDecoder.LblGroupOptions;
            case TabArchiveId:
                return ResourcesDecoder.LblTabArchive;
            default:
                throw new NotImplementedException(control.Id);
        }
    }

    /// <summary>
    /// Ids with no registered predicate are disabled, and a predicate that throws disables the
    /// control instead of letting the exception reach Office.
    /// </summary>
    public bool GetEnabled(IRibbonControl control)
    {
        if (!GetEnabledCallbacks.TryGetValue(control.Id, out var callback))
        {
            return false;
        }

        try
        {
            return callback();
        }
        catch (Exception _)
        {
            return false;
        }
    }

    /// <summary>
    /// Reports every control as visible and, as a side effect, posts an invalidation of the sender
    /// search button each time Office asks.
    /// </summary>
    public bool GetVisible(IRibbonControl control)
    {
        SafeInvalidateControl(ButtonSearchSenderId);
        return true;
    }

    /// <summary>
    /// Toggle buttons read their state straight from the filing context, so after a change the
    /// control only shows the new state once it is invalidated.
    /// </summary>
    public bool GetPressed(IRibbonControl control)
    {
        switch (control.Id)
        {
            case ButtonToggleDirectModeId:
                return _filingContext.IsDirectMode;
            case ButtonShowHiddenRecordsId:
                return _filingContext.ShowHiddenRecords;
            case ButtonSelectFirstMatchId:
                return _filingContext.IsAutoPositionEnabled;
            case ButtonDeleteAfterFilingId:
                return _filingContext.DeleteAfterArchiving;
            case ButtonStoreMessageAsDocumentId:
                // StoreMessageAsDocument is nullable; a null value falls through to the final
                // return and shows the button as not pressed.
                if (_filingContext.StoreMessageAsDocument.HasValue)
                {
                    return _filingContext.StoreMessageAsDocument.Value;
                }

                break;
            default:
                return false;
        }

        return false;
    }

    /// <summary>
    /// Each call loads a PNG from the UIInfrastructure assembly by relative pack URI and converts
    /// it to IPictureDisp for COM; nothing is cached.
    /// </summary>
    public IPictureDisp GetImage(IRibbonControl control)
    {
        var id = control.Id;
        switch (id)
        {
            case ButtonToggleViewId:
                var toggleViewImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/toggle_view_32.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(toggleViewImage);
            case ButtonSearchSenderId:
                var searchSenderImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/search_sender_32.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(searchSenderImage);
            case ButtonSearchRecipientId:
                var searchRecipientImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/search_receipient_32.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(searchRecipientImage);
            case ButtonShowHiddenRecordsId:
                var showHiddenRecordsImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/show_all_records_16.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(showHiddenRecordsImage);
            case ButtonToggleDirectModeId:
                var toggleDirectModeImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/searchNfile.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(toggleDirectModeImage);
            case ButtonSelectFirstMatchId:
                var selectFirstMatchImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/focus_record_16.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(selectFirstMatchImage);
            case ButtonDeleteAfterFilingId:
                var deleteImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/delete_16.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(deleteImage);
            case ButtonStoreMessageAsDocumentId:
                var messageAsDocumentImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/outlook_msg_16.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(messageAsDocumentImage);
            case ButtonDirectFillingId:
                var directFillingImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/file_32.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(directFillingImage);
            case ButtonConnectionStateId:
                // Chosen by the same live connection check as GetLabel, so icon and label agree
                // when both are re-read after an invalidation.
                var connectionImage = _sessionProvider.CheckConnection()
                    ? GetResourceAsBitmap(new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/connected.png",
                        UriKind.Relative))
                    : GetResourceAsBitmap(new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/disconnected.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(connectionImage);
            case TextModuleID:
                var textModuleImage = GetResourceAsBitmap(new Uri(
                    "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/textmodule64.png",
                    UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(textModuleImage);
            case ButtonOrgPositionId:
                var orgPositionImage = GetResourceAsBitmap(new Uri(
                    "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/check_consistency_32.png",
                    UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(orgPositionImage);
            // Any id without its own case, for example a future search button, gets the generic
            // search icon.
            default:
                var searchImage = GetResourceAsBitmap(
                    new Uri(
                        "/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/search_32.png",
                        UriKind.Relative));
                return PictureConverter.BitmapToPictureDisp(searchImage);
        }
    }

    /// <summary>
    /// Ribbon callbacks cannot return a Task, hence async void; the try/catch keeps an exception
    /// from escaping into Office.
    /// </summary>
    public async void OnToggleViewButtonClicked(IRibbonControl control)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(() =>
            {
                if (_filingPane.IsPaneVisible)
                {
                    _filingPane.HidePane();
                }
                else
                {
                    _filingPane.ShowPane();
                }

                // Invalidating the whole ribbon lets every callback re-read state that may depend
                // on whether the pane is shown.
                SafeInvalidate();
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Shows the connection state in a message box whose caption carries the add-in's file version,
    /// read from the executing assembly's file.
    /// </summary>
    public async void OnConnectionStateClicked(IRibbonControl control)
    {
        try
        {
            var version = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)
                .FileVersion;
            await Application.Current.Dispatcher.InvokeAsync(() =>
            {
                MessageBox.Show(
                    _sessionProvider.CheckConnection()
                        ? ResourcesDecoder.IsConnectedInfo
                        : ResourcesDecoder.IsNotConnectedInfo, ResourcesDecoder.ApplicationName + " " + version,
                    MessageBoxButton.OK, MessageBoxImage.Information);
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Shared by the sender, recipient and combined search buttons; control.Id decides which search
    /// command runs when the item is not linked yet.
    /// </summary>
    public async void OnSearchButtonClicked(IRibbonControl control)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(async () =>
            {
                // Only the first fileable element of the selection is considered; a selection
                // without one gives null, which CheckSeries and VerifyRequirements both reject.
                var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                if (CheckSeries(firstElement, "braraVio.Appointment", ResourcesDecoder.RecurringAppointmentsNotPossible))
                {
                    return;
                }

                if (!VerifyRequirements(firstElement))
                {
                    return;
                }

                // Only appointments are looked up here; for every other data type
                // CheckSyncedStatus returns its newly created result without any lookup.
                var synced = await CheckSyncedStatus(firstElement, false, "braraVio.Appointment");
                // An item already linked to a record is stored directly instead of being searched
                // for.
                if (synced.Synced)
                {
                    // Confirmed holding false means the user declined the warning prompt shown in
                    // CheckSyncedStatus, so the filing stops.
                    if (synced.Confirmed.HasValue && !synced.Confirmed.Value)
                    {
                        return;
                    }

                    if (!_sessionProvider.Application.Database.Properties.CheckGSOLS(firstElement.DataType))
                    {
                        return;
                    }

                    if (!HasImportTableSelected())
                    {
                        WarnAboutWrongImportTable();
                        return;
                    }

                    DirectStore();
                    // When no prompt answer was stored, the user is told after the direct store
                    // that the Outlook item is linked.
                    if (synced.Synced && !synced.Confirmed.HasValue)
                    {
                        ShowLinkedOlItemMessage();
                    }
                }
                else
                {
                    // Unlinked items open the pane before the search runs; an unlisted control id
                    // shows the pane but runs no command.
                    EnsurePaneVisibility();
                    switch (control.Id)
                    {
                        case ButtonSearchSenderId:
                            SearchSenderCommand.Execute(null);
                            break;
                        case ButtonSearchRecipientId:
                            SearchRecipientCommand.Execute(null);
                            break;
                        case ButtonSearchSenderAndRecipientId:
                            SearchBothCommand.Execute(null);
                            break;
                    }
                }
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Locates the record linked to the selected item and shows it, without storing anything;
    /// CheckSyncedStatus is called with isPosition true.
    /// </summary>
    public async void OnOrgPositionButtonClicked(IRibbonControl control)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(async () =>
            {
                if (!_sessionProvider.CheckConnection())
                {
                    MessageBox.Show(ResourcesDecoder.NoConnectionOld, ResourcesDecoder.ApplicationName,
                        MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }

                var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                if (!_sessionProvider.Application.Database.Properties.CheckGSOLS(firstElement.DataType))
                {
                    return;
                }

                if (CheckSeries(firstElement, "braraVio.Appointment", ResourcesDecoder.RecurringAppointmentsNotPossible))
                {
                    return;
                }

                // vCard attachments are not positioned and the click ends without a message.
                if (firstElement is IOlVCardAttachment)
                {
                    return;
                }

                if (!VerifyRequirements(firstElement))
                {
                    return;
                }

                // Contacts and appointments are looked up; with isPosition true, a missing record
                // or a contact without features leaves Synced false and leads to the error below.
                var status = await CheckSyncedStatus(firstElement, true, "braraVio.Contact", "braraVio.Appointment");
                if (!status.Synced)
                {
                    // The two numbers match the MB_OK and MB_ICONHAND values of
                    // MessageBoxCheckFlags.
                    ResourcesDecoder.ItemIsNotLinkedError.ShowMessageBox(ResourcesDecoder.Title, 0, 16);
                }
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// pressed is the new state Office reports for the toggle; the connection is only required when
    /// the mode is being switched on.
    /// </summary>
    public async void OnToggleDirectModeButtonClicked(IRibbonControl control, bool pressed)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(async () =>
            {
                if (pressed && !_sessionProvider.CheckConnection())
                {
                    MessageBox.Show(ResourcesDecoder.NoConnectionOld, ResourcesDecoder.ApplicationName,
                        MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }

                // Follows the same checks as the search buttons, except that the GSOLS check runs
                // before the series check and an unlinked item switches the context into direct
                // mode rather than running a search.
                if (pressed)
                {
                    var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                    if (!_sessionProvider.Application.Database.Properties.CheckGSOLS(firstElement.DataType))
                    {
                        return;
                    }

                    if (CheckSeries(firstElement, "braraVio.Appointment", ResourcesDecoder.RecurringAppointmentsNotPossible))
                    {
                        return;
                    }

                    if (!VerifyRequirements(firstElement))
                    {
                        return;
                    }

                    var synced = await CheckSyncedStatus(firstElement, false, "braraVio.Appointment");
                    if (synced.Synced)
                    {
                        if (synced.Confirmed.HasValue && !synced.Confirmed.Value)
                        {
                            return;
                        }

                        if (!HasImportTableSelected())
                        {
                            WarnAboutWrongImportTable();
                            return;
                        }

                        DirectStore();
                        if (synced.Synced && !synced.Confirmed.HasValue)
                        {
                            ShowLinkedOlItemMessage();
                        }
                    }
                    else
                    {
                        EnsurePaneVisibility();
                        _filingContext.SwitchToDirectMode();
                    }
                }
                else
                {
                    // Switching off always resets the mode, even without a connection.
                    _filingContext.ResetMode();
                }
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Stores the selected item directly into the current import table, after the connection,
    /// series, folder and link checks.
    /// </summary>
    public async void OnDirectFillingClicked(IRibbonControl control)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(async () =>
            {
                if (!_sessionProvider.CheckConnection())
                {
                    MessageBox.Show(ResourcesDecoder.NoConnectionOld, ResourcesDecoder.ApplicationName,
                        MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }

                var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                if (!_sessionProvider.Application.Database.Properties.CheckGSOLS(firstElement.DataType))
                {
                    return;
                }

                if (CheckSeries(firstElement, "braraVio.Appointment", ResourcesDecoder.RecurringAppointmentsNotPossible))
                {
                    return;
                }

                // vCard attachments skip the folder and link checks and go straight to the import
                // table check and DirectStore.
                if (firstElement is IOlVCardAttachment)
                {
                    if (!HasImportTableSelected())
                    {
                        WarnAboutWrongImportTable();
                        return;
                    }

                    DirectStore();
                    return;
                }

                if (!VerifyRequirements(firstElement))
                {
                    return;
                }

                // Both contacts and appointments are looked up; other types come back unchanged,
                // so they proceed to the store.
                var status = await CheckSyncedStatus(firstElement, false, "braraVio.Contact", "braraVio.Appointment");
                // Aborts only when a prompt was shown and declined; a linked item without a
                // prompt, or an unlinked item, continues.
                if (status.Synced && status.Confirmed.HasValue && !status.Confirmed.Value)
                {
                    return;
                }

                if (!HasImportTableSelected())
                {
                    WarnAboutWrongImportTable();
                    return;
                }

                DirectStore();
                if (status.Synced && !status.Confirmed.HasValue)
                {
                    ShowLinkedOlItemMessage();
                }
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Turning the option off asks for confirmation first; turning it on passes the new state to
    /// the command at once.
    /// </summary>
    public async void OnStoreMessageAsDocumentButtonClicked(IRibbonControl control, bool pressed)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(() =>
            {
                if (!pressed)
                {
                    if (AbortAfterWarning())
                    {
                        // The context was not changed, so the invalidation makes Office re-read
                        // GetPressed and the button flips back to pressed.
                        SafeInvalidateControl(ButtonStoreMessageAsDocumentId);
                        return;
                    }

                    StoreMessageAsDocumentButtonEnableCommand.Execute(pressed);
                    SafeInvalidateControl(ButtonStoreMessageAsDocumentId);
                    return;
                }

                StoreMessageAsDocumentButtonEnableCommand.Execute(pressed);
                SafeInvalidateControl(ButtonStoreMessageAsDocumentId);
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// These toggles pass the new state straight to their command, on the calling thread and
    /// without exception handling.
    /// </summary>
    public void OnDeleteAfterArchivingButtonClicked(IRibbonControl control, bool pressed)
    {
        DeleteAfterFilingButtonEnableCommand.Execute(pressed);
    }

    public void OnShowHiddenRecordsButtonClicked(IRibbonControl control, bool pressed)
    {
        ShowHiddenRecordsButtonEnableCommand.Execute(pressed);
    }

    public void OnPositionFirstElementButtonClicked(IRibbonControl control, bool pressed)
    {
        SelectFirstMatchButtonEnableCommand.Execute(pressed);
    }

    /// <summary>
    /// Inserts a text module at the caret of the mail being edited, by writing it to a temporary
    /// HTML file and letting Word insert that file.
    /// </summary>
    public async void OnInsertTextModuleButtonClicked(IRibbonControl control)
    {
        try
        {
            await Application.Current.Dispatcher.InvokeAsync(() =>
            {
                if (!_sessionProvider.CheckConnection())
                {
                    MessageBox.Show(ResourcesDecoder.NoConnectionOld, ResourcesDecoder.ApplicationName, MessageBoxButton.OK,
                        MessageBoxImage.Error);
                    return;
                }

                // The text module result is fetched before the item type is checked, so it is
                // obtained even when the active item is not a mail.
                var textModuleInfo = new WindowHelper().CreateTextModuleWindowObj(_sessionProvider.Session);
                // Only a MailItem in the active inspector is handled; any other item ends the
                // click silently.
                if (Globals.ThisAddIn.Application.ActiveInspector().CurrentItem is not MailItem selectedMailItem)
                {
                    return;
                }

                // Plain-text mails get the plain text HTML-encoded with its line breaks turned
                // into <br>, so for example "a<b\r\nc" becomes "a&lt;b<br>c"; HTML and rich text
                // mails use the HTML text as given.
                var selectedContent = selectedMailItem.BodyFormat is OlBodyFormat.olFormatPlain
                    ? System.Net.WebUtility.HtmlEncode(textModuleInfo.PlainText).Replace("\r\n", "<br>").Replace("\n", "<br>")
                    : textModuleInfo.HTMLText;

                // The inspector's Word editor gives access to the Word selection, which is where
                // the file content is inserted.
                Microsoft.Office.Interop.Word.Document outlookCaret =
                    selectedMailItem.Application.ActiveInspector().WordEditor;
                object confirmConversions = false;
                object link = Type.Missing;
                // The check is case-insensitive because it runs on a lowered copy: "<HTML>…" is
                // kept as is, while "<p>x</p>" becomes "<html><p>x</p></html>".
                if (!selectedContent.ToLower().StartsWith("<html>"))
                {
                    selectedContent = "<html>" + selectedContent + "</html>";
                }

                var tempHtml = string.Empty;
                try
                {
                    tempHtml = WriteTempFile(selectedContent);
                    outlookCaret.Application.Selection.InsertFile(tempHtml, ref link, ref link, ref link,
                        ref confirmConversions);
                    // After the insert, one character before the caret is deleted.
                    outlookCaret.Application.Selection.TypeBackspace();
                }
                catch (Exception _)
                {
                }
                finally
                {
                    // The temporary file is deleted whether or not the insert succeeded.
                    File.Delete(tempHtml);
                }
            });
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Office asks once per ribbon type: the explorer window and the mail compose window get
    /// different XML, and any other ribbon gets an empty string and so no custom UI.
    /// </summary>
    public string GetCustomUI(string ribbonID)
    {
        return ribbonID switch
        {
            "Microsoft.Outlook.Explorer" => GetResourceText("braraVio.Outlook.Connector.Ribbon.xml"),
            "Microsoft.Outlook.Mail.Compose" => GetResourceText(
                "braraVio.Outlook.Connector.RibbonTextModule.xml"),
            _ => string.Empty
        };
    }

    /// <summary>
    /// Already called by the constructor; each further call adds another set of event
    /// subscriptions, so every event would then invalidate more than once.
    /// </summary>
    public void Initialize()
    {
        try
        {
            RegisterCommandCallbacks();
            // Table changes can come in bursts, so they go through the debounce instead of
            // invalidating the whole ribbon each time.
            _filingContext.TableChanged += (_, _) => { DebouncedInvalidate(); };
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Imported from shlwapi by ordinal 185; shows a message box with a "don't show again" option
    /// whose choice Windows stores under the pszRegVal name, and once suppressed it returns
    /// iDefault without showing anything.
    /// </summary>
    [DllImport("shlwapi.dll", EntryPoint = "#185", ExactSpelling = true,
        CallingConvention = CallingConvention.StdCall)]
    public static extern int SHMessageBoxCheck(
        [In] nint hwnd,
        [In] string pszText,
        [In] string pszTitle,
        [In] MessageBoxCheckFlags uType,
        [In] int iDefault,
        [In] string pszRegVal);

    /// <summary>
    /// Values of the Win32 MB_ message box flags; buttons and icon are combined with a bitwise OR.
    /// </summary>
    public enum MessageBoxCheckFlags : uint
    {
        MB_OK = 0U,
        MB_OKCANCEL = 1U,
        MB_YESNO = 4U,
        MB_ICONHAND = 16U,
        MB_ICONQUESTION = 32U,
        MB_ICONEXCLAMATION = 48U,
        MB_ICONINFORMATION = 64U
    }

    /// <summary>
    /// Returns null when the handle does not belong to a WPF HwndSource or its root visual is not a
    /// Window.
    /// </summary>
    public static Window? GetWindowFromIntPtr(IntPtr hwnd)
    {
        return HwndSource.FromHwnd(hwnd)?.RootVisual as Window;
    }

    /// <summary>
    /// Returns true when the user declines turning off storing the mail as a document; 6 is the
    /// Win32 IDYES result.
    /// </summary>
    private bool AbortAfterWarning()
    {
        try
        {
            // The default of 6 means that once the dialog is suppressed it counts as yes and the
            // change goes ahead.
            var result = SHMessageBoxCheck(_filingPane.GetActiveExplorerHandle(),
                "Sind Sie sicher, dass Sie die E-Mail nicht als Dokument ablegen möchten?", "Achtung",
                MessageBoxCheckFlags.MB_YESNO | MessageBoxCheckFlags.MB_ICONQUESTION, 6,
                "braravio.outlook.connector.showwarning");
            return result != 6;
        }
        catch (Exception _)
        {
            // A failure while showing the dialog lets the change go ahead rather than blocking it.
            return false;
        }
    }

    /// <summary>
    /// Returns true, after showing errorMessage, only for a synchronizable recurring element of the
    /// given data type; null and non-synchronizable elements give false without a message.
    /// </summary>
    private bool CheckSeries(IFileable fileable, string dataTypeName, string errorMessage)
    {
        if (fileable is not ISynchronizable synchronizable || !synchronizable.IsRecurring ||
            fileable.DataType != dataTypeName)
        {
            return false;
        }

        MessageBox.Show(errorMessage, ResourcesDecoder.Title, MessageBoxButton.OK, MessageBoxImage.Error);
        return true;
    }

    /// <summary>
    /// Contacts and appointments must sit in their configured target folder; any other data type
    /// passes without a check, and a null element fails without a message.
    /// </summary>
    private bool VerifyRequirements(IFileable fileable)
    {
        var currentFolderValid = false;
        if (fileable is null)
        {
            return false;
        }

        string? error = null;
        // A new repository is created on each call and kept in the field; the resolved target
        // folder is recorded in its folder data as well as being used for the check.
        _olBaseRepository = _factory.Create<IOutlookBaseRepository>();
        switch (fileable.DataType)
        {
            case "braraVio.Contact":
                var contactTarget = GetTargetFolder("OSOLS_ContactPath", OlDefaultFolders.olFolderContacts);
                _olBaseRepository.OlFolderData.ContactsTarget = contactTarget;
                // Only folder names are compared, ordinally and so case-sensitively; a folder with
                // the same name in another location also passes.
                currentFolderValid = string.CompareOrdinal(
                    fileable.GetCurrentFolder().Name, contactTarget.Name) == 0;
                error = string.Format(ResourcesDecoder.ContactFolderNotPossible, contactTarget.Name);
                break;
            case "braraVio.Appointment":
                var appointmentTarget = GetTargetFolder("OSOLS_AppointmentPath", OlDefaultFolders.olFolderCalendar);
                _olBaseRepository.OlFolderData.AppointmentsTarget = appointmentTarget;
                currentFolderValid = string.CompareOrdinal(
                    fileable.GetCurrentFolder().Name, appointmentTarget.Name) == 0;
                error = string.Format(ResourcesDecoder.AppointmentFolderNotPossible, appointmentTarget.Name);
                break;
            default:
                return true;
        }

        if (!currentFolderValid)
        {
            MessageBox.Show(error, ResourcesDecoder.Title, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        return currentFolderValid;
    }

    /// <summary>
    /// The folder path comes from a private property of the current database user, and the lookup
    /// is given Outlook's matching default folder as well.
    /// </summary>
    private Folder GetTargetFolder(string propertyName, OlDefaultFolders olFolder)
    {
        _sessionProvider.Session.Users.CurrentUser.PrivateProperties.TryReadProperty(propertyName,
            out string contactPath);
        return Globals.ThisAddIn.Application.GetOutlookFolder(olFolder, contactPath);
    }

    /// <summary>
    /// Stores the first selected element into the import table that the filing context reports for
    /// its data type and table name, warning instead when there is none.
    /// </summary>
    private void DirectStore()
    {
        var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
        var orgTable = _filingContext.GetCurrentImportTable(firstElement?.DataType, firstElement?.OrgTableName);
        if (orgTable is null)
        {
            WarnAboutWrongImportTable();
            return;
        }

        _table = orgTable;
        EnsurePaneVisibility();
        _filingContext.Errors.Clear();
        // Steps are cleared only when the mode actually changes, so repeated direct stores in
        // direct-store mode keep the existing steps.
        if (_filingContext.Mode != FilingMode.DirectStore)
        {
            _filingContext.Mode = FilingMode.DirectStore;
            _filingContext.ClearSteps();
        }

        // The activity state and mode must be set before DirectStore is called on the context.
        _filingContext.ActivityState = ActivityState.DirectStoreMode;
        _filingContext.DirectStore(orgTable);
    }

    /// <summary>
    /// The layout is initialized on every call, even when the pane is already visible; the ribbon
    /// is then invalidated so the view button reflects the pane.
    /// </summary>
    private void EnsurePaneVisibility()
    {
        _filingPane.InitializeLayout();
        if (!_filingPane.IsPaneVisible)
        {
            _filingPane.ShowPane();
        }

        SafeInvalidate();
    }

    /// <summary>
    /// Checks whether the item is linked to an existing record and, if so, positions and shows that
    /// record; callers read Synced as linked and Confirmed as the answer to a warning prompt.
    /// </summary>
    private async Task<ISyncedStatusResult> CheckSyncedStatus(IFileable fileable, bool isPosition = false,
        params string[] dataTypeName)
    {
        var result = _factory.Create<ISyncedStatusResult>();
        // Data types outside the list return the freshly created result untouched.
        if (!dataTypeName.Contains(fileable.DataType))
        {
            return result;
        }

        try
        {
            // COM objects for the tables are passed through the pool, which the using declaration
            // disposes when the method returns.
            using var comReleasePool = _factory.Create<IComReleasePool>();

            var orgId = fileable.OrgId;
            var orgTableName = fileable.OrgTableName;
            // Items without a stored table name or record id count as not linked.
            if (string.IsNullOrEmpty(orgTableName) || string.IsNullOrEmpty(orgId))
            {
                return result;
            }

            // Existence is decided in the background session; only when the record is found there
            // is the foreground table moved to it and shown.
            var backTable =
                comReleasePool.Infuse(_sessionProvider.BackgroundSession.Tables[orgTableName]);
            var table = comReleasePool.Infuse(_sessionProvider.Session.Tables[orgTableName]);
            if (!FindById(backTable, orgId))
            {
                if (isPosition)
                {
                    return result;
                }

                // The 1 and 48 match MB_OKCANCEL and MB_ICONEXCLAMATION in MessageBoxCheckFlags;
                // the answer is stored in Confirmed and the item still counts as linked.
                result.Confirmed = ResourcesDecoder.OutlookLinkedRecordMissingWarning.ShowMessageBox(
                    ResourcesDecoder.Title, 1, 48);
                result.Synced = true;
                return result;
            }

            // The result is not checked: a record found in the background session is taken to
            // exist in the foreground table too.
            FindById(table, orgId);

            _sessionProvider.Application.ShowTable(table);
            result.Synced = true;

            // Only contacts go on to check for features; a linked appointment is done at this
            // point.
            if (fileable.DataType != "braraVio.Contact")
            {
                return result;
            }

            var existFeatures = await _factory.Create<IOrgFeatureRepository>()
                .QueryAreExistingFeaturesAsync(orgId, orgTableName, CancellationToken.None);
            if (existFeatures)
            {
                return result;
            }

            // When positioning, a contact without features counts as not linked, so
            // OnOrgPositionButtonClicked shows its not-linked error.
            if (isPosition)
            {
                result.Synced = false;
                return result;
            }

            result.Confirmed = ResourcesDecoder.OutlookFavoriteMissingWarning.ShowMessageBox(ResourcesDecoder.Title,
                1, 48);
        }
        catch (Exception e)
        {
            Console.WriteLine(e);
            throw;
        }

        return result;
    }


    /// <summary>
    /// Moves the cursor to the record with the given ID, and if none exists returns to the record
    /// it was on before; the active index is restored in both cases.
    /// </summary>
    private static bool FindById(Table table, string id)
    {
        var originalValue = table.Fields["ID"].Value;
        var originalIndex = table.Indexes.ActiveIndex;
        ActivateIndex(table, "ID");
        // On success the cursor stays on the match, which is what CheckSyncedStatus relies on
        // before ShowTable.
        var found = table.Find(id, OrgDbNavEnum.dbnWholeTable);
        if (!found)
        {
            // Going to the top first lets the second Find locate the previous record again.
            table.GoTop();
            table.Find(originalValue);
        }

        ActivateIndex(table, originalIndex.Name);

        return found;
    }

    private void ShowLinkedOlItemMessage()
    {
        ResourcesDecoder.LinkedOlItem.ShowMessageBox(ResourcesDecoder.Title, 0, 64);
    }

    /// <summary>
    /// A name that is not an existing index is ignored and the active index stays unchanged.
    /// </summary>
    private static void ActivateIndex(Table table, string name)
    {
        if (table.Indexes.IsItem(name))
        {
            table.Indexes.SetActiveIndex(name);
        }
    }

    /// <summary>
    /// Reads the element from the context factory's first selection source rather than from
    /// _selectionSource, and names its storage type in the warning.
    /// </summary>
    private void WarnAboutWrongImportTable()
    {
        var firstElement = _filingContext.ContextFactory.SelectionSources.FirstOrDefault()?.SelectedElements
            .FirstOrDefault();
        string type, hint;
        // Type patterns are tested in order, so an element implementing more than one of these
        // interfaces gets the first matching case.
        switch (firstElement)
        {
            case IOutlookMessage:
                type = ResourcesDecoder.String_EmailStorage;
                hint = ResourcesDecoder.String_Emails;
                break;
            case IOutlookAppointment:
                type = ResourcesDecoder.String_AppointmentStorage;
                hint = ResourcesDecoder.String_Appointments;
                break;
            case IOutlookContact outlookContact:
                var tableName = outlookContact.OrgTableName;
                type = ResourcesDecoder.String_ContactStorage;
                switch (tableName)
                {
                    // Contacts from the table with this exact name get the contact-person hint;
                    // every other table name, and null, gets the address hint.
                    case { } when Equals(tableName, "Ansprechpartner"):
                        hint = ResourcesDecoder.String_Contacts_ContactPerson;
                        break;
                    default:
                        hint = ResourcesDecoder.String_Contacts_Address;
                        break;
                }

                break;
            case IOutlookMeeting:
                type = ResourcesDecoder.String_MeetingStorage;
                hint = ResourcesDecoder.String_Meetings;
                break;
            default:
                // Unknown elements show their runtime type name; with no element both values are
                // null.
                type = firstElement?.GetType().ToString();
                hint = firstElement?.GetType().ToString();
                break;
        }

        MessageBox.Show(
            string.Format(ResourcesDecoder.String_TableForElementIsNotActivated, type,
                hint), ResourcesDecoder.ApplicationName,
            MessageBoxButton.OK, MessageBoxImage.Warning);
    }

    /// <summary>
    /// Wires context events and command CanExecuteChanged events to ribbon invalidation and fills
    /// the enabled predicates; it runs before the ribbon exists.
    /// </summary>
    private void RegisterCommandCallbacks()
    {
        _filingContext.SettingsChanged += OnSettingsChanged;
        _filingContext.SearchCategories.CollectionChanged += (_, _) => { DebouncedInvalidate(); };
        _filingContext.ModeChanged += (_, _) => { SafeInvalidateControl(ButtonToggleDirectModeId); };
        // The view toggle and connection state buttons are always enabled; every other button asks
        // its command's CanExecute.
        GetEnabledCallbacks[ButtonToggleViewId] = () => true;
        GetEnabledCallbacks[ButtonConnectionStateId] = () => true;
        GetEnabledCallbacks[ButtonSearchSenderId] = () => SearchSenderCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonSearchRecipientId] = () => SearchRecipientCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonSearchSenderAndRecipientId] = () => SearchBothCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonOrgPositionId] = () => OrgPositionButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonToggleDirectModeId] = () => ToggleDirectModeButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonDirectFillingId] = () => DirectFillingButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonStoreMessageAsDocumentId] =
            () => StoreMessageAsDocumentButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonDeleteAfterFilingId] = () => DeleteAfterFilingButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonShowHiddenRecordsId] = () => ShowHiddenRecordsButtonEnableCommand.CanExecute(null);
        GetEnabledCallbacks[ButtonSelectFirstMatchId] = () => SelectFirstMatchButtonEnableCommand.CanExecute(null);


        List<ICommand> commands =
        [
            SearchSenderCommand,
            SearchRecipientCommand,
            SearchBothCommand,
            OrgPositionButtonEnableCommand,
            ToggleDirectModeButtonEnableCommand,
            DirectFillingButtonEnableCommand,
            StoreMessageAsDocumentButtonEnableCommand,
            DeleteAfterFilingButtonEnableCommand,
            ShowHiddenRecordsButtonEnableCommand,
            SelectFirstMatchButtonEnableCommand
        ];
        // Each command now invalidates only its own button when its CanExecute result may have
        // changed.
        commands.ForEach(x => x.CanExecuteChanged += OnXOnCanExecuteChanged);
    }

    /// <summary>
    /// Maps the sending command to its button by interface type; the first matching case wins, and
    /// senders matching none are ignored.
    /// </summary>
    private void OnXOnCanExecuteChanged(object sender, EventArgs e)
    {
        // Before OnRibbonLoad there is nothing to invalidate.
        if (_ribbon is null)
        {
            return;
        }

        switch (sender)
        {
            case ISearchSenderCommand senderCommand:
                SafeInvalidateControl(ButtonSearchSenderId);
                return;
            case ISearchRecipientCommand recipientCommand:
                SafeInvalidateControl(ButtonSearchRecipientId);
                return;
            case ISearchBothCommand searchSenderBothCommand:
                SafeInvalidateControl(ButtonSearchSenderAndRecipientId);
                return;
            case IToggleDirectModeButtonEnableCommand toggleDirectModeButtonCommand:
                SafeInvalidateControl(ButtonToggleDirectModeId);
                return;
            case IDirectFillingButtonEnableCommand directFillingButtonCommand:
                SafeInvalidateControl(ButtonDirectFillingId);
                return;
            case IOrgPositionButtonEnableCommand orgPositionButtonEnableCommand:
                SafeInvalidateControl(ButtonOrgPositionId);
                return;
            case IStoreMessageAsDocumentButtonEnableCommand storeMessageAsDocumentButtonEnableCommand:
                SafeInvalidateControl(ButtonStoreMessageAsDocumentId);
                return;
            case IDeleteAfterFilingButtonEnableCommand deleteAfterFilingButtonEnableCommand:
                SafeInvalidateControl(ButtonDeleteAfterFilingId);
                return;
            case ISelectFirstMatchButtonEnableCommand selectFirstMatchButtonEnableCommand:
                SafeInvalidateControl(ButtonSelectFirstMatchId);
                return;
            case IShowHiddenRecordsButtonEnableCommand showHiddenRecordsButtonEnableCommand:
                SafeInvalidateControl(ButtonShowHiddenRecordsId);
                return;
        }
    }

    /// <summary>
    /// Looks up the current import table for the first selected element and caches it in _table;
    /// any exception, including one raised while reading the selection, yields false.
    /// </summary>
    private bool HasImportTableSelected()
    {
        try
        {
            var firstElement = _selectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
            var orgTable = _filingContext.GetCurrentImportTable(firstElement?.DataType, firstElement.OrgTableName);
            _table = orgTable;
            return orgTable is not null;
        }
        catch (Exception _)
        {
            return false;
        }
    }

    /// <summary>
    /// Settings changes can alter the four option toggles, so those are invalidated for Office to
    /// re-read GetPressed.
    /// </summary>
    private void OnSettingsChanged(object sender, EventArgs e)
    {
        try
        {
            if (_ribbon is null)
            {
                return;
            }

            SafeInvalidateControl(ButtonDeleteAfterFilingId);
            SafeInvalidateControl(ButtonStoreMessageAsDocumentId);
            SafeInvalidateControl(ButtonSelectFirstMatchId);
            SafeInvalidateControl(ButtonShowHiddenRecordsId);
        }
        catch (Exception _)
        {
        }
    }

    /// <summary>
    /// Matches manifest resource names case-insensitively and returns the text of the first match;
    /// a match whose stream is null gives an empty string, and no match gives null.
    /// </summary>
    private static string GetResourceText(string resourceName)
    {
        var asm = Assembly.GetExecutingAssembly();
        var resourceNames = asm.GetManifestResourceNames();
        foreach (var streamName in from t in resourceNames
                 where string.Compare(resourceName, t, StringComparison.OrdinalIgnoreCase) == 0
                 select asm.GetManifestResourceStream(t))
        {
            if (streamName is null)
            {
                return string.Empty;
            }

            using var resourceReader = new StreamReader(streamName);
            return resourceReader.ReadToEnd();
        }

        return null;
    }

    /// <summary>
    /// Reads a WPF pack resource into a GDI+ Bitmap; a null resource stream gives a null bitmap.
    /// </summary>
    private static Bitmap GetResourceAsBitmap(Uri uri)
    {
        var resourceStream = Application.GetResourceStream(uri);
        if (resourceStream is null)
        {
            return null;
        }

        return new Bitmap(resourceStream.Stream);
    }

    /// <summary>
    /// The file gets an .html extension so that Word's InsertFile treats it as HTML; it is written
    /// with Encoding.Default.
    /// </summary>
    private string WriteTempFile(string htmlContent)
    {
        var tempHtmlPath = Path.ChangeExtension(Path.GetTempFileName(), "html");
        File.WriteAllText(tempHtmlPath, htmlContent, System.Text.Encoding.Default);
        return tempHtmlPath;
    }

    /// <summary>
    /// Derives from AxHost only to reach its protected static GetIPictureDispFromPicture, which
    /// converts a GDI+ image into the IPictureDisp that ribbon image callbacks return; the private
    /// constructor keeps it from being instantiated.
    /// </summary>
    private sealed class PictureConverter : AxHost
    {
        private PictureConverter() : base(string.Empty)
        {
        }

        private static IPictureDisp ImageToPictureDisp(Image image)
        {
            return (IPictureDisp)GetIPictureDispFromPicture(image);
        }

        // ReSharper disable once MemberHidesStaticFromOuterClass
        public static IPictureDisp BitmapToPictureDisp(Image oBitmap)
        {
            return ImageToPictureDisp(oBitmap);
        }
    }

    /// <summary>
    /// Runs the action asynchronously on the captured UI context, or synchronously on the current
    /// thread when no context was captured.
    /// </summary>
    private void Post(Action action)
    {
        if (_ui is null)
        {
            action();
            return;
        }

        _ui.Post(_ => action(), null);
    }

    /// <summary>
    /// Invalidating the whole ribbon makes Office re-query every callback of every control.
    /// </summary>
    private void SafeInvalidate()
    {
        Post(() => _ribbon?.Invalidate());
    }

    /// <summary>
    /// Invalidates a single control, so Office only re-queries that control's callbacks.
    /// </summary>
    private void SafeInvalidateControl(string id)
    {
        Post(() => _ribbon?.InvalidateControl(id));
    }

    /// <summary>
    /// Each call restarts a one-shot timer, so a burst of events yields a single full invalidation
    /// dueMs after the last one; with the default, calls at 0, 50 and 100 ms invalidate once at
    /// about 220 ms.
    /// </summary>
    private void DebouncedInvalidate(int dueMs = 120)
    {
        if (_debounce is null)
        {
            _debounce = new System.Timers.Timer(dueMs) { AutoReset = false };
            // Elapsed is raised on a thread-pool thread, which is why it goes through
            // SafeInvalidate and Post instead of calling the ribbon directly.
            _debounce.Elapsed += (_, __) => SafeInvalidate();
        }
        else
        {
            _debounce.Interval = dueMs;
        }

        // Stopping before starting resets the countdown when the timer is already running.
        _debounce.Stop();
        _debounce.Start();
    }
}
