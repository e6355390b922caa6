/*
 * Exposes a COM automation object through which the host database application attaches itself,
 * detaches, and starts or cancels syncing of its contacts and appointments into Outlook folders.
 * Register records the calling application in the session provider and initializes the filing
 * context on the WPF dispatcher. It starts a full sync when the current user's OSOLS_AutoStart
 * property is true. Each sync call resets the notify icon presenter, checks the connection and a
 * database property, and resolves the target Outlook folder from a user property. It then passes a
 * contact or appointment gateway to the filing context on the dispatcher. A full Synchronize runs
 * contacts then appointments, using _abortSyncTcs to learn when the contact run has ended and
 * whether to go on, and failures reach COM callers as COMException.
 */
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Connector.AddIn;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows;
using System.Xml.Linq;
using Folder = Microsoft.Office.Interop.Outlook.Folder;
using OlDefaultFolders = Microsoft.Office.Interop.Outlook.OlDefaultFolders;

namespace braraVio.Outlook.Connector.Automation
{
    [ComVisible(true)]
    public sealed partial class Application : IComApplication
    {
        /// <summary>
        /// Serializes Register's update check against Drop's removal of an application from the
        /// session provider.
        /// </summary>
        private readonly object _mutex;
        private readonly IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> _filingContext;
        private readonly ISessionProvider _sessionProvider;
        private readonly Ribbon _ribbon;
        private INotifyIconPresenter _notifyIconPresenter;
        private IBraraVioBaseRepository _orgBaseRepository;
        private readonly IStartSyncCommand _startSyncCommand;
        /// <summary>
        /// Outcome of the current sync run: true makes Synchronize stop before appointments, false
        /// lets it continue. It is replaced at the start of each Synchronize and completed through
        /// TrySetResult, so only the first result set on an instance counts.
        /// </summary>
        private TaskCompletionSource<bool> _abortSyncTcs;
        private readonly IInstanceFactory _factory;
                                             
        #region Native methods
        [DllImport("user32.dll", SetLastError = true)]
        static extern IntPtr FindWindow(string lpClassName, string lpWindowName);
        [DllImport("user32.dll", SetLastError = true)]

        static extern IntPtr FindWindowEx(IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow);
        /// <summary>
        /// Used by MessageBoxShow to raise the active Outlook explorer before a message box
        /// appears.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool SetForegroundWindow(IntPtr hWnd);
        #endregion


        /// <summary>
        /// Wires the dependencies, binds the Outlook repository to the add-in's Outlook
        /// application, and routes the start-sync command to StartSynchronization so command
        /// executions take the background task path.
        /// </summary>
        public Application(IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext, ISessionProvider sessionProvider, IFilingTaskPane filingTaskPane,
            Ribbon ribbon, Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook.IOutlookBaseRepository outlookBaseRepository, IBraraVioBaseRepository orgBaseRepository,
            IStartSyncCommand startSyncCommand, INotifyIconPresenter notifyIconPresenter, IInstanceFactory instanceFactory)
        {
            _mutex = new object();
            // Created here as well, so the plural sync methods can complete a source even when
            // they are called before any Synchronize.
            _abortSyncTcs = new TaskCompletionSource<bool>();

            _filingContext = filingContext;
            _sessionProvider = sessionProvider;
            _nativeFilingPane = filingTaskPane;
            _ribbon = ribbon;
            _olBaseRepository = outlookBaseRepository;
            _olBaseRepository.Application = Globals.ThisAddIn.Application;
            _orgBaseRepository = orgBaseRepository;
            _startSyncCommand = startSyncCommand;
            _startSyncCommand.ExecuteCallback = StartSynchronization;
            _notifyIconPresenter = notifyIconPresenter;
            _factory = instanceFactory;
        }

        /// <summary>
        /// Reports the presenter's busy flag only when connected and a presenter exists. Otherwise
        /// it throws a COMException carrying NoConnection or NotInitialized, checked in that order,
        /// with the error code converted by ToIntBitwise.
        /// </summary>
        public bool IsBusy => _sessionProvider.CheckConnection() ? _notifyIconPresenter?.IsBusy ?? throw new COMException(ResourcesDecoder.NotInitialized, ErrorCode.FmsNotInitialized.ToIntBitwise()) : throw new COMException(ResourcesDecoder.NoConnection, ErrorCode.FmsNoConnection.ToIntBitwise());

        public void Register(object application)
        {
            try
            {
                if (application is null) throw new ArgumentException(nameof(application));

                // The argument is converted through dynamic dispatch to the interop Application
                // type. An object that can't be converted throws here, before the lock, and the
                // outer catch passes it on to the caller.
                var data = (braraVio.Interop.Data.Application)(application as dynamic);

                lock (_mutex)
                {
                    // A repeated registration of the already active application returns without
                    // reinitializing; CheckUpdateNecessity decides the cases.
                    if (!CheckUpdateNecessity(application))
                        return;

                    var fileName = (application as dynamic).Database.FileName;
                }
                // Initialization runs on the WPF dispatcher, and Register does not wait for the
                // work after the lambda's first await, so it can return before the filing context
                // is ready.
                System.Windows.Application.Current.Dispatcher.Invoke(async () =>
                {
                    var stopwatch = _factory.Create<IExecutionTimer>();
                    stopwatch.Start();

                    try
                    {
                        _sessionProvider.SetActiveApplication(data, stopwatch);

                        await _filingContext.InitializeAsync(stopwatch);

                        _notifyIconPresenter.NotifyIcon.Visible = true;
                        _filingContext.IsConnected = true;

                        stopwatch.Stop();

                        // The repository switches to the background session only after
                        // initialization has succeeded.
                        _orgBaseRepository.Database = _sessionProvider.BackgroundSession;

                        // Auto-start runs a full sync without message boxes when the private user
                        // property reads as true; a missing or false property skips it.
                        if (OrgProperties.TryReadProperty(_sessionProvider.BackgroundSession.Users.CurrentUser.PrivateProperties, "OSOLS_AutoStart", out bool property) && property)
                            await Synchronize(false);
                    }
                    catch (System.Exception)
                    {
                        // Setup failures are swallowed once the timer stops, so any step not yet
                        // reached, such as showing the icon or setting IsConnected, stays undone.
                        stopwatch.Stop();
                    }
                });
            }
            catch (System.Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Removes the application from the session provider and hides the notify icon, on the
        /// dispatcher and under _mutex. Every exception is swallowed, so Drop never fails toward
        /// the COM caller.
        /// </summary>
        public void Drop(object application)
        {
            try
            {
                System.Windows.Application.Current.Dispatcher.Invoke(() =>
                {
                    lock (_mutex)
                    {
                        _sessionProvider.DropApplication(application as dynamic);

                        if (_notifyIconPresenter is null)
                            return;

                        _notifyIconPresenter.NotifyIcon.Visible = false;
                    }
                });
            }
            catch (System.Exception)
            {
            }
        }


        #region Syncing methods

        /// <summary>
        /// Delegates to the presenter's cancel command. A missing presenter makes this a no-op, and
        /// errors surface as a COMException holding only the original message.
        /// </summary>
        public void CancelSynchronization()
        {
            try
            {
                if (_notifyIconPresenter is null)
                    return;

                _notifyIconPresenter.CancelSyncCommand.Execute(_notifyIconPresenter);
            }
            catch (System.Exception ex)
            {
                throw new COMException(ex.Message);
            }
        }

        public async Task Synchronize(object isShowmessage)
        {
            try
            {
                // A fresh source per run, so an earlier run's result can't decide this one.
                _abortSyncTcs = new TaskCompletionSource<bool>();
                // Awaiting this does not wait for the dispatched sync to finish, because
                // SynchronizeOlItems returns once the dispatcher hands back its inner task. The
                // next line is what waits for the contact run to report its outcome.
                await SynchronizeContacts(isShowmessage);

                // Example: a contact run that is cancelled or lacks the licence sets true, so
                // appointments are skipped. A contact run ending with a non-null presenter result
                // sets false, so appointments follow.
                if (await _abortSyncTcs.Task) return;

                await SynchronizeAppointments(isShowmessage);
            }
            catch (System.Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Syncs one given table in Adding mode, without the licence check or message boxes. The
        /// table must be a Table whose import configuration names braraVio.Appointment; otherwise
        /// TryGetTable throws and the error becomes a COMException. Unlike the plural form, it
        /// leaves _abortSyncTcs untouched.
        /// </summary>
        public async Task SynchronizeAppointment(object table)
        {
            try
            {
                _notifyIconPresenter.Reset();


                // A failed check returns quietly, with IsBusy already cleared by IsCancelSyncing.
                if (IsCancelSyncing())
                { return; }

                TryGetTable(table, OlItemType.Appointments, out var result);
                _orgBaseRepository.Table = result;

                Folder folder = GetTargetFolder("OSOLS_AppointmentPath", OlDefaultFolders.olFolderCalendar);
                _olBaseRepository.OlFolderData.AppointmentsTarget = folder;

                var gateway = _factory.Create<IOlAppointmentItem>();
                ResetGateway(gateway, SyncingType.Adding);
                await SynchronizeOlItems(gateway);
            }
            catch (OperationCanceledException oex)
            {
                // OperationCanceledException is caught first only to rewrap it; a COMException
                // passes through unchanged so its error code is kept.
                throw new COMException(oex.Message);
            }
            catch (COMException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new COMException(ex.Message);
            }
        }

        /// <summary>
        /// Syncs all appointments in Ignored mode as a mass sync, which adds the OSOLS licence
        /// check. isShowMessage is bound dynamically to the bool parameter. Every early exit and
        /// caught failure sets _abortSyncTcs to true before returning or rethrowing.
        /// </summary>
        public async Task SynchronizeAppointments(object isShowMessage)
        {
            try
            {
                _notifyIconPresenter.Reset();

                if (IsCancelSyncing())
                { _abortSyncTcs.TrySetResult(true); return; }

                Folder folder = GetTargetFolder("OSOLS_AppointmentPath", OlDefaultFolders.olFolderCalendar);
                _olBaseRepository.OlFolderData.AppointmentsTarget = folder;

                var gateway = _factory.Create<IOlAppointmentItem>();
                ResetGateway(gateway, SyncingType.Ignored);

                await SynchronizeOlItems(gateway, isShowMessage as dynamic, true);
            }
            catch (OperationCanceledException oex)
            {
                _abortSyncTcs.TrySetResult(true);
                throw new COMException(oex.Message);
            }
            catch (COMException)
            {
                _abortSyncTcs.TrySetResult(true);
                throw;
            }
            catch (System.Exception ex)
            {
                _abortSyncTcs.TrySetResult(true);
                throw new COMException(ex.Message);
            }
        }
            
        /// <summary>
        /// Contact counterpart of SynchronizeAppointment, using braraVio.Contact tables, the
        /// OSOLS_ContactPath user property and the default contacts folder.
        /// </summary>
        public async Task SynchronizeContact(object table)
        {
            try
            {
                _notifyIconPresenter.Reset();


                if (IsCancelSyncing())
                { return; }

                TryGetTable(table, OlItemType.Contacts, out var result);
                _orgBaseRepository.Table = result;

                Folder folder = GetTargetFolder("OSOLS_ContactPath", OlDefaultFolders.olFolderContacts);
                _olBaseRepository.OlFolderData.ContactsTarget = folder;

                var gateway = _factory.Create<IOlContactItem>();
                ResetGateway(gateway, SyncingType.Adding);
                await SynchronizeOlItems(gateway);
            }
            catch (OperationCanceledException oex)
            { 
                throw new COMException(oex.Message); 
            }
            catch (COMException)
            {
                throw; 
            }
            catch (System.Exception ex)
            {
                throw new COMException(ex.Message); 
            }
        }

        /// <summary>
        /// Contact counterpart of SynchronizeAppointments. As the first step of Synchronize, its
        /// true result on an early exit or failure stops the appointment run.
        /// </summary>
        public async Task SynchronizeContacts(object isShowMessage)
        {
            try
            {
                _notifyIconPresenter.Reset();

                if (IsCancelSyncing())
                { _abortSyncTcs.TrySetResult(true); return; }


                Folder folder = GetTargetFolder("OSOLS_ContactPath", OlDefaultFolders.olFolderContacts);
                _olBaseRepository.OlFolderData.ContactsTarget = folder;

                var gateway = _factory.Create<IOlContactItem>();
                ResetGateway(gateway, SyncingType.Ignored);
                await SynchronizeOlItems(gateway, isShowMessage as dynamic, true);

            }
            catch (OperationCanceledException oex)
            {
                _abortSyncTcs.TrySetResult(true);
                throw new COMException(oex.Message);
            }
            catch (COMException)
            {
                _abortSyncTcs.TrySetResult(true);
                throw; 
            }
            catch (System.Exception ex)
            {
                _abortSyncTcs.TrySetResult(true);
                throw new COMException(ex.Message); 
            }

        }
        #endregion

        #region Private methods

        /// <summary>
        /// Grants the feature when the database licence has it, or on a personal licence
        /// regardless. Example: no OSOLS feature with OrgDbLicencePersonal gives true, while no
        /// feature with any other licence type gives false.
        /// </summary>
        private static bool CheckLicenceStatus(_Application application, string licenseFeature)
        {
            var result = application.Database.get_LicenseHasFeature(licenseFeature);

            if (!result && (application.Database.LicenseType is OrgDbLicenseEnum.OrgDbLicencePersonal))
                result = true;

            return result;
        }
        /// <summary>
        /// Decides whether Register should reinitialize. Examples: no active application gives
        /// true; the same application again gives false; a different application while the active
        /// one has an empty file name gives false; any exception while comparing gives true.
        /// </summary>
        private bool CheckUpdateNecessity(object application)
        {
            try
            {
                if (_sessionProvider.Application is null)
                    return true;

                return _sessionProvider.Application != (application as dynamic) &&
                    !string.IsNullOrEmpty(_sessionProvider.Application.Database.FileName);
            }
            catch (System.Exception)
            {
                return true;
            }
        }

        private bool IsCancelSyncing()
        {
            // The connection is checked first, so Application is only dereferenced once connected.
            // The "braraVio.Contact" property check applies to appointment syncs as well. Clearing
            // IsBusy lets the UI leave the busy state.
            if (!_sessionProvider.CheckConnection() || !OrgProperties.CheckGSOLS(_sessionProvider.Application.Database.Properties, "braraVio.Contact") || _notifyIconPresenter is null)
            {
                if (_notifyIconPresenter is not null) _notifyIconPresenter.IsBusy = false;

                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Validates the COM argument and returns it typed. It either returns true with result set
        /// or throws, clearing IsBusy first so the UI leaves the busy state.
        /// </summary>
        private bool TryGetTable(object parameter, OlItemType olItemsType, out Table result)
        {
            try
            {
                result = null;

                if (parameter is not Table table)
                {
                    throw new ArgumentException(string.Format(ResourcesDecoder.WrongParameter,
                        typeof(Table).FullName), nameof(parameter));
                }

                string dataType = null;

                // Only contacts and appointments map to a data type; Mail, Journals and any other
                // value fall through to the out-of-range exception.
                switch (olItemsType)
                {
                    case OlItemType.Contacts:
                        dataType = "braraVio.Contact";
                        break;
                    case OlItemType.Appointments:
                        dataType = "braraVio.Appointment";
                        break;
                    case OlItemType.Mail:
                    case OlItemType.Journals:
                    default: throw new ArgumentOutOfRangeException(nameof(olItemsType), olItemsType, null);
                }

                if (!CheckTable(table, dataType))
                {
                    throw new ArgumentException(string.Format(ResourcesDecoder.WrongTable,
                        table.Name), nameof(table));
                }

                result = table;
                return true;
            }
            catch (System.Exception)
            {
                _notifyIconPresenter.IsBusy = false;
                throw;
            }
        }
        private bool CheckTable(Table table, string dataType)
        {
            bool result = false;
            // A table qualifies only if its "ImportConfiguration" XML has an ImportType element
            // whose DataType attribute matches, ignoring case. For example,
            // DataType="BRARAVIO.CONTACT" matches contacts. A missing property gives false;
            // malformed XML throws from Parse.
            if (OrgProperties.TryReadProperty(table.Properties, "ImportConfiguration", out string value))
            {
                result = XDocument.Parse(value)
                    .Descendants("ImportType").Attributes("DataType")
                    .Any(a => string.Equals(a.Value, dataType,
                        StringComparison.OrdinalIgnoreCase));
            }

            return result;
        }
        /// <summary>
        /// Single-table syncs pass Adding and mass syncs pass Ignored.
        /// </summary>
        private void ResetGateway(ISyncable gateway, SyncingType syncingType)
        {
            gateway.SynchronizationType = syncingType;
        }
        /// <summary>
        /// Runs the sync on the WPF dispatcher. Awaiting InvokeAsync with a Func&lt;Task&gt; yields
        /// the inner task without awaiting it, so this method can return before the sync ends.
        /// Callers that need the outcome wait on _abortSyncTcs, which every path sets except a null
        /// presenter result.
        /// </summary>
        private async Task SynchronizeOlItems(ISyncable gateway, bool isShowMessage = false, bool isMassSyncing = false)
        {
            await System.Windows.Application.Current.Dispatcher.InvokeAsync(new Func<Task>(async () =>
            {
                try
                {
                    if (isMassSyncing)
                    {
                        // The licence check applies only to mass syncs. A missing OSOLS feature
                        // notifies the filing pane, shows a warning, aborts the run and clears
                        // IsBusy.
                        const string osolsFeature = "OSOLS";

                        if (!CheckLicenceStatus(_sessionProvider.Application, osolsFeature))
                        {
                            _nativeFilingPane.NotifyLicenceMissing();
                            MessageBoxShow(ResourcesDecoder.FeaturecodeOLOLSMissing, MessageBoxImage.Exclamation);
                            _abortSyncTcs.TrySetResult(true);
                            _notifyIconPresenter.IsBusy = false;
                            return;
                        }
                    }

                    // SynchroniseProc throws OperationCanceledException when the presenter's token
                    // was cancelled, even after the sync itself has returned.
                    await SynchroniseProc(gateway, isShowMessage);

                    // A null result leaves _abortSyncTcs unset.
                    var resultTcs = await _notifyIconPresenter.TaskCompletionSource.Task;

                    if (resultTcs is not null) _abortSyncTcs.TrySetResult(false);
                }
                catch (OperationCanceledException oex)
                {
                    // The aborted message names the gateway's data type. Both catch branches show
                    // a box only when isShowMessage is true, and both mark the run aborted.
                    string dataTypeName = gateway.DataType.GetDataTypeName();
                    var message = string.Format(ResourcesDecoder.SynchronizationAborted, dataTypeName);

                    if (isShowMessage) MessageBoxShow($"{message}\r\n{oex.Message}", MessageBoxImage.Error);

                    _abortSyncTcs.TrySetResult(true);
                }
                catch (System.Exception ex)
                {
                    if (isShowMessage) MessageBoxShow($"{ex.Message}", MessageBoxImage.Error);

                    _abortSyncTcs.TrySetResult(true);
                }
            }));
        }
        /// <summary>
        /// Reads the user's folder path property from the foreground session and resolves it with
        /// the given default Outlook folder. Whatever TryReadProperty yields is passed on, whether
        /// or not it found the property. Failures clear IsBusy and rethrow.
        /// </summary>
        private Folder GetTargetFolder(string propertyName, OlDefaultFolders olFolder)
        {
            try
            {
                OrgProperties.TryReadProperty(_sessionProvider.Session.Users.CurrentUser.PrivateProperties, propertyName, out string outlookCategory);

                return OlApplication.GetOutlookFolder(Globals.ThisAddIn.Application, olFolder, outlookCategory);
            }
            catch (System.Exception)
            {
                _notifyIconPresenter.IsBusy = false;
                throw;
            }
        }

        private async Task SynchroniseProc(ISyncable gateway, bool isShowMessage = false)
        {
            try
            {
                // The returned object must be a Task<object>; the cast throws otherwise.
                var result = await (Task<object>)_filingContext.OlSynchronizationProcAsync(gateway);

                if (isShowMessage) MessageBoxShow(result.ToString(), MessageBoxImage.Information);

                // The cancellation check comes after the message, so a cancelled run still shows
                // its result before the caller reports the abort.
                _notifyIconPresenter.CancellationTokenSource.Token.ThrowIfCancellationRequested();
            }
            catch (OperationCanceledException)
            {
                throw;
            }
            catch (System.Exception)
            {
                throw;
            }
        }
        #region Job methods

        /// <summary>
        /// Run sync jobs on a seperate thread to ensure UI stability
        /// and prevent a COMException by auto closing the add-in due to a waiting processing time
        /// of Outlook exceeding 2 minutes.
        /// </summary>
        private void StartSynchronization(object isShowMessage)
        {
            // The task isn't awaited, so the command callback returns at once while the sync
            // proceeds on the thread pool and hands its UI work to the dispatcher.
            Task.Run(async () =>
            {
                await Synchronize(isShowMessage);
            });
        }
        #endregion
        /// <summary>
        /// Raises the active explorer window before showing an OK-only box with the resource title
        /// and the given icon.
        /// </summary>
        private void MessageBoxShow(string message, MessageBoxImage icon)
        {
            SetForegroundWindow(_nativeFilingPane.GetActiveExplorerHandle());
            SysString.ShowMessageBox(message, ResourcesDecoder.Title, (int)MessageBoxButton.OK, (int)icon, (int)MessageBoxResult.OK,
                (int)MessageBoxOptions.ServiceNotification);
        }
        #endregion
    }
}
