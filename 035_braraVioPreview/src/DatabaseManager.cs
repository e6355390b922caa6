/*
 * Connects the preview window to the host database application by following the active table and
 * its current record, building document view models for that record and raising events for the
 * preview. ReactOnTableChanged picks the table, replaces the TableChangedWrapper and reads its OLE
 * object fields. Document properties are queried through an ExternalDocumentProvider built from a
 * reduced copy of the database connection string. Record moves arrive through the wrapper's
 * RecordChanged event, and UpdateRequested, Sleep and WakeUp switch this following off and on.
 * Quitting the host saves the window geometry and raises ShutDownRequested.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using log4net;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Preview.Common.Logging;
using braraVio.Preview.ExternalDocuments;
using braraVio.Preview.Properties;
using braraVio.Preview.ViewModels;
using Field = braraVio.Interop.DbServer.Field;
using braraVio.Preview.Resources.Localization;
using Table = braraVio.Interop.DbServer.Table;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Windows.Controls;

namespace braraVio.Preview
{
    public sealed partial class DatabaseManager : MarshalByRefObject, IDisposable
    {


        /// <summary>
        /// Raised with a freshly built document collection for the newly current record each time.
        /// </summary>
        public event EventHandler<PreviewChangedEventArgs> RecordChanged;
        /// <summary>
        /// Raised when the followed table is replaced or refreshed, including when no table is
        /// active.
        /// </summary>
        public event EventHandler<PreviewChangedEventArgs> ActiveTableLayoutChanged;
        /// <summary>
        /// Raised only after ShutDown has saved the layout and released the table wrappers, once
        /// the host reports it is quitting.
        /// </summary>
        public event EventHandler<EventArgs> ShutDownRequested;

        /// <summary>
        /// Raises ActiveTableLayoutChanged with an already built document list; with no subscribers
        /// nothing is raised or logged. The log text reads the current wrapper's table name, so
        /// _tableChangedWrapper must be set when this runs.
        /// </summary>
        public void NotifyTableLayoutChanged(ObservableCollection<IViewModelBase> documentFields)
        {
            if (ActiveTableLayoutChanged != null)
            {
                var e = new PreviewChangedEventArgs
                            {
                                DocumentFields = documentFields
                            };
                ActiveTableLayoutChanged.Invoke(this, e);
                Logger.InfoIfEnabled(_log,
                    () =>String.Format("TablelayoutChanged-Event fired - {0} Documents from table \"{1}\"",
                        documentFields.Count, _tableChangedWrapper.TableName));
            }
        }

        /// <summary>
        /// Used when no table is active: an EmptyFieldViewModel is appended to the caller's
        /// collection before the event is raised, so subscribers never receive an empty list.
        /// Without subscribers the collection is left unchanged.
        /// </summary>
        public void NotifyTableLayoutChanged(PreviewChangedEventArgs e)
        {
            if(ActiveTableLayoutChanged ==null)
                return;
            e.DocumentFields.Add(new braraVio.Preview.ViewModels.EmptyFieldViewModel());
            ActiveTableLayoutChanged.Invoke(this,e);
            Logger.InfoIfEnabled(_log, () => String.Format("layout has no table"));
        }


        private void NotifyShutDownRequested()
        {
            if (ShutDownRequested != null)
            {
                ShutDownRequested.Invoke(this, EventArgs.Empty);
                Logger.InfoIfEnabled(_log,()=>"Shutdown-Event fired");
            }
        }

        private void NotifyRecordChanged()
        {
            // Documents are loaded only when someone listens, since building the list queries the
            // SQL provider.
            if (RecordChanged != null)
            {
                // The handler list is copied to a local so the invocation uses the subscribers
                // present at this point.
                var changed = RecordChanged;
                ObservableCollection<IViewModelBase> docFields = RequestDocumentsFromCurrentWrapper(GetDocumentFieldsFromCurrentWrapper());
                var e = new PreviewChangedEventArgs
                                   {
                                       DocumentFields = docFields
                                   };
                changed.Invoke(this, e);

                _log.InfoIfEnabled(()=> String.Format("RecordChanged-Event fired - {0} Documents from table \"{1}\"",
                    docFields.Count, _tableChangedWrapper.TableName));
            }
        }

        /// <summary>
        /// pbProceed is set to true for every command, so the host is never stopped from going
        /// ahead; only the quit command is acted on.
        /// </summary>
        private void OnOrgApplicationCommand(OrgDataCommandEnum CommandId, out bool pbProceed)
        {
            pbProceed = true;
            if (CommandId != OrgDataCommandEnum.orgDataCommandAppQuit)
                return;

            _log.InfoIfEnabled(()=> "braraVio shutdown detected, will be dispose the application");
            // ShutDown runs before the event so the window layout is saved and the wrappers are
            // disposed before subscribers react.
            ShutDown();
            NotifyShutDownRequested();
        }

        private void OnActiveTableLayoutChanged()
        {
            // Not forced: switching to a layout that shows the same table keeps the current
            // wrapper and documents.
            ReactOnTableChanged(forceUpdate: false);
        }

        private void OnCurrentTableRecordChanged(object sender, EventArgs e)
        {
            _log.InfoIfEnabled(()=> "Record changed");
            // While updates are locked, record moves are dropped; they are caught up when
            // UpdateRequested is set back to true, which forces a full refresh.
            if (UpdateRequested == false)
            {
                _log.InfoIfEnabled(()=> "Updated locked");
                return;
            }
            // Repeated notifications for the same record are skipped, but a null e always goes
            // through. Example: with OID "A" current, a report of "A" with real args does nothing,
            // while a move to "B" stores "B" and raises RecordChanged.
            if (_currentRecordOid == _tableChangedWrapper.RecordOID && e != null)
                return;

            _currentRecordOid = _tableChangedWrapper.RecordOID;
            NotifyRecordChanged();
        }
        
        /// <summary>
        /// Host application object; every table, property and license query goes through it.
        /// </summary>
        private readonly Interop.Data.Application _application;
        /// <summary>
        /// File extensions handed to InternalDocumentViewModel, filled by LoadBadFileTypes.
        /// </summary>
        private IEnumerable<string> _badFiles;    
        /// <summary>
        /// OID of the record whose documents were last published, compared in
        /// OnCurrentTableRecordChanged to skip duplicate record events.
        /// </summary>
        private string _currentRecordOid = String.Empty;
        private bool _updateRequested = true;
        /// <summary>
        /// Set from the FT license feature and handed to each document view model.
        /// </summary>
        private bool _canPreviewAll = false;
        /// <summary>
        /// OLE object field names of the followed table, taken during the last table change.
        /// </summary>
        private List<string> _currentFields;
        /// <summary>
        /// Table handled by the last ReactOnTableChanged call; its name is compared to avoid
        /// rebuilding for the same table.
        /// </summary>
        private Table _selectedTable;
        private braraVio.Preview.ExternalDocuments.ExternalDocumentProvider _sqlProvider = null;
        /// <summary>
        /// Wrapper whose record position supplies the documents: the active table, or its visible
        /// detail table when only that has document fields.
        /// </summary>
        private TableChangedWrapper _tableChangedWrapper = null;
        /// <summary>
        /// Holds the active table's wrapper while a detail table's wrapper is current, so
        /// IgnoreTableChanges disposes both together.
        /// </summary>
        private TableChangedWrapper _masterTableWrapper = null;

        /// <summary>
        /// ProgID of the COM class instantiated in the constructor and released in Dispose.
        /// </summary>
        private readonly string ProgId = "braraVio.Tools.Pdf";        
        /// <summary>
        /// Property name looked up first among the current user's private properties, then among
        /// the database properties.
        /// </summary>
        private const string BADTYPESPROPERTY = "OSDPR_DiskPreviewTypes";
        private readonly string _comObjectMethodName = "ExtractAttachment";
        private readonly string _attTmpDir = "braraVioAttachmentPreviewTempDir";
        private readonly string _attTmpFile = "braraVioAttachmentPreviewTempFile";
        private readonly string _pdfExtension = ".pdf";


        /// <summary>
        /// License feature code checked by SetPreviewLicense.
        /// </summary>
        private const string FEATURECODEFT = "FT";
        private static readonly ILog _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Window layout, SQL provider, file-type list and license flag are read from the host
        /// first. The creating thread and its apartment are then recorded before the COM object is
        /// created, so Dispose can tell whether it runs on that thread. A missing ProgID throws
        /// InvalidOperationException after the earlier steps have run.
        /// </summary>
        public DatabaseManager(Interop.Data.Application context)
        {
            // A null context throws here, before any host object is read.
            _application = context ?? throw new ArgumentNullException("Application");
            LoadUserLayoutProperities();
            WireUpSqlProvider();
            LoadBadFileTypes();
            SetPreviewLicense();
            _log.DebugIfEnabled(()=>"ctor processed");

            _creatorThreadId = Thread.CurrentThread.ManagedThreadId;
            _creatorApt = Thread.CurrentThread.GetApartmentState();

            _progType = Type.GetTypeFromProgID(ProgId) ?? throw new InvalidOperationException($"ProgID '{ProgId}' not found.");
            _comObject = Activator.CreateInstance(_progType);
        }

        ~DatabaseManager()
        {
            // Finalizer: last resort if Dispose wasn’t called
            Dispose(false);
        }


        public bool CanPreviewAll
        {
            get { return _canPreviewAll; }
        }

        public bool UpdateRequested
        {
            get { return _updateRequested; }
            // Every assignment of true forces a refresh of the active table, even if the value was
            // already true; false only blocks unforced table and record updates.
            set
            {
                _updateRequested = value;
                if (value)
                    ReactOnTableChanged(forceUpdate: true);
            }
        }
        
        public bool AlwaysOnTop { get; set; }

        private void LoadUserLayoutProperities()
        {
            // Without a saved value, the window keeps the geometry it was created with.
            if (_application.Database.Users.CurrentUser.PrivateProperties.IsItem("PreviewLayout"))
            {
                Window appWindow = System.Windows.Application.Current.MainWindow;
                string layout =
                    (string)
                    _application.Database.Users.CurrentUser.PrivateProperties["PreviewLayout"].Value;
                // The main window is passed by ref to the geometry helper, which applies the saved
                // string to it.
                WindowGeometry.RestoreGeometryFromString(layout, ref appWindow);
                _log.InfoIfEnabled(()=> "Restored window settings...");
                _log.DebugIfEnabled(()=> String.Format("Window settings: {0}", layout));
            }
            else
            {
                _log.InfoIfEnabled(()=> "No user window settings found");
            }
        }

        private void SaveUserLayoutProperities()
        {
            var propName = "PreviewLayout";
            string layout = string.Empty;
            // The main window belongs to the UI thread, so its geometry is read through the
            // dispatcher; the call waits, so layout is filled before it is stored.
            System.Windows.Application.Current.Dispatcher.Invoke(new Action(() =>
                layout = WindowGeometry.ConvertGeometryToString(System.Windows.Application.Current.MainWindow)));
            // The private property is overwritten when it exists and created otherwise, so each
            // user keeps one value.
            if (_application.Database.Users.CurrentUser.PrivateProperties.IsItem(propName))
            {
                _application.Database.Users.CurrentUser.PrivateProperties[propName].Value = layout;
            }
            else
            {
                _application.Database.Users.CurrentUser.PrivateProperties.Create(propName, layout);
            }

            _log.InfoIfEnabled(()=> "Window settings saved");
            _log.DebugIfEnabled(()=> String.Format("Window settings: {0}", layout));
        }


        /// <summary>
        /// Reads the FT feature once, at construction.
        /// </summary>
        private void SetPreviewLicense()
        {
            _canPreviewAll = _application.Database.get_LicenseHasFeature(FEATURECODEFT);
            _log.InfoIfEnabled(()=> String.Format("Database has feature code FT: \"{0}\"",_canPreviewAll ? "yes" : "no"));
        }

        /// <summary>
        /// Builds a new connection string holding Pooling=True plus only five recognised keys from
        /// the host's string; all other keys are dropped. Keys are matched after trimming and
        /// upper-casing, and values are copied as they are. A pair whose value contains '=' is
        /// skipped because it splits into more than two parts. Example: "Data
        /// Source=\SQLEXPRESS;Provider=X;Initial Catalog=Db" becomes "Pooling=True;Data
        /// Source=.\SQLEXPRESS;Initial Catalog=Db;".
        /// </summary>
        private void WireUpSqlProvider()
        {

            var builder = new StringBuilder();
            builder.Append("Pooling=True;");
            var parts = _application.Database.ConnectionString.Split(';');
            string connectionString = string.Empty;
            foreach (string part in parts)
            {
                if (string.IsNullOrWhiteSpace(part) == false)
                {
                    var subParts = part.Split('=');
                    if(subParts.Length != 2 || 
                        string.IsNullOrWhiteSpace(subParts[0])||
                        string.IsNullOrWhiteSpace(subParts[1]))
                        continue;

                    switch (subParts[0].Trim().ToUpper())
                    {
                        case "PASSWORD":
                            builder.AppendFormat("Password={0};",subParts[1]);
                            break;                        
                        case "USER ID":
                            builder.AppendFormat("User ID={0};", subParts[1]);
                            break;
                        case "INITIAL CATALOG":
                            builder.AppendFormat("Initial Catalog={0};", subParts[1]);
                            break;
                        case "DATA SOURCE":
                            builder.AppendFormat("Data Source={0};",CorrectDataSource(subParts[1]));
                            break;
                        case "INTEGRATED SECURITY":
                            builder.AppendFormat("Integrated Security={0};",subParts[1]);
                            break;
                        default:
                            continue;
                    }
                }
            }
            connectionString = builder.ToString();

            _sqlProvider = new ExternalDocumentProvider(connectionString);
            _log.InfoIfEnabled(()=> "ConnectionString parsed");
        }
        /// <summary>
        /// Disposing both wrappers before dropping them keeps an old table's record events from
        /// reaching this object after a switch.
        /// </summary>
        private void IgnoreTableChanges()
        {
            _masterTableWrapper?.Dispose();
            _masterTableWrapper = null;
            _tableChangedWrapper?.Dispose();
            _tableChangedWrapper = null;
        }

        /// <summary>
        /// Chooses the table whose documents are shown and raises ActiveTableLayoutChanged. An
        /// unforced call for the same table name returns at once, and forceUpdate also overrides
        /// the UpdateRequested lock.
        /// </summary>
        private void ReactOnTableChanged(bool forceUpdate)
        {
            var currentSelectedTable = this._application.ActiveTable;
                if ((_selectedTable != null) && (currentSelectedTable!=null)
                    && (_selectedTable.Name==currentSelectedTable.Name) && (forceUpdate == false))
                    return;
    

            // With no active table, an empty collection is sent, which the second
            // NotifyTableLayoutChanged overload fills with an EmptyFieldViewModel. _selectedTable
            // is cleared so the next table always counts as new.
            if (currentSelectedTable == null)
            {
                _log.DebugIfEnabled(() => String.Format("TableLayout changed: {0}", "no table selected"));
                NotifyTableLayoutChanged(new PreviewChangedEventArgs()
                {
                    DocumentFields = new ObservableCollection<IViewModelBase>()
                });
                _selectedTable = null;
                return;
            }


            // The table is remembered before the lock check, so while updates are locked, a later
            // unforced call for this same table returns at the first check; only a forced refresh
            // picks the change up.
            this._selectedTable = currentSelectedTable;
            _log.DebugIfEnabled(() =>String.Format("TableLayout changed: {0}", currentSelectedTable.Name));

            if (forceUpdate == false && UpdateRequested == false)
            {
                _log.InfoIfEnabled(()=> "Updated locked");
                return;
            }

            // Disposes the previous wrappers and subscribes to record moves of the active table.
            ActivateCurrentTableWrapper();

            _currentFields = GetDocumentFieldsFromCurrentWrapper();
            // When the active table has no OLE document fields, the visible detail table is tried
            // instead, and it replaces the current wrapper only if it has document fields. That
            // wrapper gets no RecordChanged handler: the active table's wrapper keeps its own, so
            // moves in the active table refresh the preview, until the next activation, Sleep or
            // ShutDown disposes it.
            if (_currentFields.Count == 0)
            {
                string relatedTableName = RequestRelatedTableNameFromActiveTable();
                if (string.IsNullOrWhiteSpace(relatedTableName) == false)
                {
                    TableChangedWrapper newWrapper = GetTableWrapper(relatedTableName);
                    List<string> fields = GetDocumentFieldsFromWrapper(newWrapper);
                    if (fields.Any())
                    {
                        _masterTableWrapper = _tableChangedWrapper;
                        _tableChangedWrapper = newWrapper;
                        ObservableCollection<IViewModelBase> docFields = RequestDocumentsFromWrapper(fields, newWrapper);
                        NotifyTableLayoutChanged(docFields);
                        _log.DebugIfEnabled(()=>"Leaving...");
                        return;
                    }
                }
            }
            // Reached for a table with document fields, or when no detail table with document
            // fields exists; with zero fields the list ends up holding a single
            // EmptyFieldViewModel.
            ObservableCollection<IViewModelBase> documentFields = RequestDocumentsFromCurrentWrapper(_currentFields);
            NotifyTableLayoutChanged(documentFields);
        }

        /// <summary>
        /// Picks the extension list by precedence: the user's private property, then the database
        /// property, then the application setting, which is also used when reading a property
        /// throws. The value is split on ';', so a trailing separator leaves an empty entry, as
        /// "a;b;" gives "a", "b" and "".
        /// </summary>
        private void LoadBadFileTypes()
        {
            try
            {
                if (_application.Database.Users.CurrentUser.PrivateProperties.IsItem(BADTYPESPROPERTY))
                {
                    string types =
                        _application.Database.Users.CurrentUser.PrivateProperties[BADTYPESPROPERTY].Value.ToString();
                    _log.InfoIfEnabled(()=> String.Format("Files with extension \"{0}\" will be temporarily saved on disk, user-definied",
                                      types));
                    _badFiles = types.Split(';');
                }
                else if (_application.Database.Properties.IsItem(BADTYPESPROPERTY))
                {
                    string types = _application.Database.Properties[BADTYPESPROPERTY].Value.ToString();
                    _log.InfoIfEnabled(()=> String.Format(
                        "Files with extensions \"{0}\" will be temporarily saved on disk, for all users",
                        types));
                    _badFiles = types.Split(';');
                }
                else
                {
                    _log.InfoIfEnabled(()=> "No files will be temporarily saved on disk");
                    string bt = Settings.Default.BadFileTypes;
                    _badFiles = bt.Split(';');
                }
            }
            catch (Exception ex)
            {
                _log.ErrorIfEnabled(()=> String.Format("Exception while reading Property \"{0}\": {1}", BADTYPESPROPERTY,ex));
                var types = Settings.Default.BadFileTypes;
                _log.InfoIfEnabled(()=> String.Format("Loading fallback: {0}", types));
                _badFiles = types.Split(';');
            }
        }

        /// <summary>
        /// Looks for a detail table only when the active table's model reports detail tables; the
        /// workspace is reached from the active layout two parents up. Returns an empty string when
        /// nothing is found.
        /// </summary>
        private string RequestRelatedTableNameFromActiveTable()
        {
            if (_tableChangedWrapper.Model.DetailTables)
            {
                Workspace workspace = _application.ActiveTableLayout.Parent.Parent.Workspaces.ActiveWorkspace;
                string tablename = GetVisibleDetailTable(workspace.Columns, _tableChangedWrapper);
                _log.InfoIfEnabled(()=> String.Format(
                    "Found \"{0}\" as visible detail table for table \"{1}\"",
                    string.IsNullOrWhiteSpace(tablename)?"none":tablename,    
                    _tableChangedWrapper.TableName));
                return tablename;
            }
            _log.InfoIfEnabled(()=> String.Format("No detail table found for table \"{0}\"",
                              _tableChangedWrapper.TableName));
            return string.Empty;
        }

        /// <summary>
        /// Walks visible workspace columns and their frames in order. A detail frame ends the
        /// search by recursing into its own columns and returning that result, even when empty, and
        /// a master frame stops scanning the rest of that column. Any other frame's table is
        /// returned when a database relation has currentTable as master and that table as detail.
        /// </summary>
        private string GetVisibleDetailTable(WorkspaceColumns columns, TableChangedWrapper currentTable)
        {
            foreach (WorkspaceColumn column in columns)
            {
                if (column.Visible)
                {
                    foreach (WorkspaceFrame frame in column.Frames)
                    {
                        if (frame.Type == OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeDetail)
                        {
                            return GetVisibleDetailTable(frame.Columns, currentTable);
                        }
                        if (frame.Type == OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTypeMaster)
                        {
                            break;
                        }
                        // A matched detail table is logged and returned;
                        // GetTableWrapper throws when the frame's table is missing.
                        if (IsDetailTable(currentTable, GetTableWrapper(frame.TableLayout.Table.Name)))
                        {
                            string tablename = frame.TableLayout.Table.Name;
                            _log.DebugIfEnabled(()=> String.Format("Visible detailtable: {0}",
                                           tablename));
                            return tablename;
                        }
                    }
                }
            }
            _log.DebugIfEnabled(()=> "no detailtable found");
            return string.Empty;
        }

        /// <summary>
        /// Scans every relation of the database for one whose master is sourceTable and whose
        /// detail is targetTable, compared by name; the first match returns true.
        /// </summary>
        private bool IsDetailTable(TableChangedWrapper sourceTable, TableChangedWrapper targetTable)
        {
            foreach (Relation relation in _application.Database.Relations)
            {
                if (relation.MasterTable.Name == sourceTable.TableName &&
                    relation.DetailTable.Name == targetTable.TableName)
                {
                    _log.DebugIfEnabled(()=> String.Format("{0} is a detailtable of {1}",
                                    sourceTable.TableName, targetTable.TableName));
                    return true;
                }
            }
            _log.DebugIfEnabled(()=> String.Format("{0} is NOT detailtable of {1}",
                              sourceTable.TableName, targetTable.TableName));
            return false;
        }

        /// <summary>
        /// A data source starting with a backslash gets a leading dot, so "\SQLEXPRESS" becomes
        /// ".\SQLEXPRESS", the local-machine form of an instance name; other values pass through.
        /// </summary>
        private string CorrectDataSource(string connectionString)
        {
            if (connectionString.StartsWith(@"\"))
            {
                connectionString = @"." + connectionString;
            }
            return connectionString;
        }

        /// <summary>
        /// Throws ArgumentException when the database has no table of that name.
        /// </summary>
        private TableChangedWrapper GetTableWrapper(string tableName)
        {
            if (_application.Database.Tables.IsItem(tableName))
            { 
                return new TableChangedWrapper(_application.Database.Tables[tableName]);
            }
            throw new ArgumentException("table does not exists.");
        }

        public void ActivateTableWrapper(string tableName)
        {
            // The old wrappers are disposed before the new one is created, so only one
            // active-table wrapper at a time has OnCurrentTableRecordChanged attached.
            IgnoreTableChanges();
            _tableChangedWrapper = GetTableWrapper(tableName);
            _tableChangedWrapper.RecordChanged += OnCurrentTableRecordChanged;
            _log.InfoIfEnabled(()=> String.Format("Table \"{0}\" registered", tableName));
        }

        public void ActivateCurrentTableWrapper()
        {
            // ActiveTable must not be null here; ReactOnTableChanged calls this only after
            // checking it.
            ActivateTableWrapper(_application.ActiveTable.Name);   
        }
        
        /// <summary>
        /// Events are disabled and both wrappers are disposed, so no record moves are seen until
        /// WakeUp.
        /// </summary>
        public void Sleep()
        {
            DisableEvents();  
            IgnoreTableChanges();
        }

        public void WakeUp()
        {
            EnableEvents();
            // Forced, because the same table may be active again and would otherwise be skipped by
            // the name check.
            ReactOnTableChanged(forceUpdate: true);
        }

        public void ShutDown()
        {
            // The layout is saved before the wrappers are released.
            SaveUserLayoutProperities();
            IgnoreTableChanges();
            _log.InfoIfEnabled(()=> "Databasemanager is down");
        }

        /// <summary>
        /// Collects the names of readable OLE object fields in the model's field order; an empty
        /// list is what makes ReactOnTableChanged try a detail table.
        /// </summary>
        public List<string> GetDocumentFieldsFromWrapper(TableChangedWrapper ninja)
        {
            var docFields = new List<string>();
            foreach (Field field in ninja.Model.Fields)
            {
                if (field.CanRead &&
                    field.Type == OrgDbFieldTypesEnum.orgDbFieldTypeOleObject)
                {
                    docFields.Add(field.Name);
                }
            }
            _log.DebugIfEnabled(()=> String.Format("Found {0} filled document fields" ,docFields.Count));
            return docFields;
        }

        public List<string> GetDocumentFieldsFromCurrentWrapper()
        {
           return GetDocumentFieldsFromWrapper(_tableChangedWrapper);
        }

        public ObservableCollection<IViewModelBase> RequestDocumentsFromCurrentWrapper(List<string> documentFields)
        {
            return RequestDocumentsFromWrapper(documentFields, _tableChangedWrapper);
        }

        /// <summary>
        /// Builds the view models for the wrapper's current record. With records and a current OID,
        /// the provider returns one property per field: failures become ErrorViewModel, non-linked
        /// fields become InternalDocumentViewModel only when the field's document is readable, and
        /// linked ones become ExternalDocumentViewModel, each followed by AddAttachmentViewModel.
        /// Without a position, a zero related count gives an EmptyFieldViewModel and EOF gives a
        /// WarningViewModel.
        /// </summary>
        public ObservableCollection<IViewModelBase> RequestDocumentsFromWrapper(List<string> documentFields, TableChangedWrapper wrapper)
        {
            var docs = new ObservableCollection<IViewModelBase>();
            if (wrapper.Model.RecCount > 0 && wrapper.RecordOID != null)
            {
                IViewModelBase viewModelBase;
                foreach (DocumentProperty property in _sqlProvider.GetDocumentPropertyList(wrapper.RecordOID, documentFields.ToList(), wrapper.TableName))
                {
                    if (property.ExceptionOccurred)
                    {
                        viewModelBase = new ErrorViewModel(wrapper, String.Empty, property.Exception);
                        docs.Add(viewModelBase);
                    }
                    else
                    if (property.IsLinked == false)
                    {
                        // The field is looked up by the name the provider returned, so that name
                        // must match a field of the wrapper's model.
                        Field field = wrapper.Model.Fields[property.FieldName];
                        if (field.Document != null &&
                            field.Document.CanRead)
                        {
                            viewModelBase = new InternalDocumentViewModel(field.Document, _badFiles, _canPreviewAll, wrapper);                            
                                docs.Add(viewModelBase);
                            AddAttachmentViewModel(viewModelBase, wrapper, property.IsLinked, ref docs);
                        }
                    }
                    else
                    {
                        Field field = wrapper.Model.Fields[property.FieldName];
                        viewModelBase = new ExternalDocumentViewModel(property, field, _canPreviewAll, wrapper);
                        docs.Add(viewModelBase);
                        AddAttachmentViewModel(viewModelBase, wrapper, property.IsLinked, ref docs);
                    }
                }
                _log.InfoIfEnabled(()=> String.Format( "Loading {0} document(s)", docs.Count));
            }
            else
            {
                if (wrapper.Model.RelatedRecCount == 0)
                {
                    _log.DebugIfEnabled(()=> "Releated table rec count = 0");
                    docs.Add(new EmptyFieldViewModel(wrapper));
                }
                else if (wrapper.Model.Eof)
                {
                    _log.DebugIfEnabled(()=> String.Format( "Warning: EOF on table: {0}", wrapper.TableName));
                    docs.Add(
                        new WarningViewModel(wrapper,
                                             String.Format(Strings.NoPositionOnDatasetWarningViewModel, wrapper.DisplayName)));
                }

            }
            // Guarantees at least one entry, so the first element selected below is never null.
            // Example: two fields whose documents are unreadable add nothing and end here with one
            // EmptyFieldViewModel.
            if (docs.Count == 0)
            {
                _log.DebugIfEnabled(()=> "All documents fields are empty");
                docs.Add(new EmptyFieldViewModel(wrapper));
            }
            docs.FirstOrDefault().IsSelected = true;
            return docs;
        }

        /// <summary>
        /// Builds a unique name from the fixed prefix and a new GUID, so repeated saves into the
        /// same temp directory do not collide.
        /// </summary>
        private string GetTempFile(IViewModelBase pdfViewModel)
        {
            var filename = string.Format("{0}{1}", _attTmpFile, Guid.NewGuid().ToString());
            return pdfViewModel.SaveOnTempPath(pdfViewModel.FileExtension, _attTmpDir, filename);
        }
        #region COM-Help

        // STA helpers
        private readonly int _creatorThreadId;
        /// <summary>
        /// Together with _creatorThreadId, decides in ReleaseComObjectOnCorrectThread whether the
        /// release goes through PostToCreatorThread.
        /// </summary>
        private readonly ApartmentState _creatorApt;

        private readonly Type _progType;
        /// <summary>
        /// Cleared in Dispose after release, so a second Dispose does nothing with it.
        /// </summary>
        private object _comObject;
        private bool _disposed;
        #endregion



        #region IDisposable

        // Allow callers to explicitly release the wrapped COM object.
        void IDisposable.Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this); // Finalizer no longer needed
        }

        /// <summary>
        /// Runs once, guarded by _disposed, for both explicit Dispose and the finalizer; a failed
        /// release is logged as a warning and the reference is still cleared.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_disposed) return;

            if (_comObject != null)
            {
                try
                {
                    ReleaseComObjectOnCorrectThread(_comObject);
                }
                catch (Exception ex)
                {
                    _log?.Warn("Failed releasing COM object", ex);
                }
                finally
                {
                    _comObject = null;
                }
            }
            _disposed = true;
        }

        private void ReleaseComObjectOnCorrectThread(object obj)
        {
            // The condition holds only when the creator thread was STA and the current thread is a
            // different one.
            if (_creatorApt == ApartmentState.STA &&
                Thread.CurrentThread.ManagedThreadId != _creatorThreadId)
            {
                // FinalReleaseComObject drops the runtime wrapper's reference count to zero, so
                // _comObject must not be used afterwards.
                PostToCreatorThread(() => Marshal.FinalReleaseComObject(obj));
                return;
            }

            // Same STA (or MTA/Finalizer): release directly
            Marshal.FinalReleaseComObject(obj);
        }

        private void PostToCreatorThread(Action action)
        {
            action();
        }
        #endregion
    }

        /// <summary>
        /// Ignores a null action and otherwise runs it synchronously on the dispatcher's thread
        /// through Dispatcher.Invoke.
        /// </summary>
        internal static class DispatcherExtensions
    {
        public static void Invoke(this Dispatcher dispatcher, Action action)
        {
            if (action != null)
            {
                dispatcher.Invoke(action);
            }
        }


    }

}
