/*
 * Backs the preview window: it holds the document entries for the current record, the selected
 * entry and the window title, and mirrors two window settings into a DatabaseManager. Startup
 * reads the settings, subscribes to the manager's layout and record events and wakes it up. Each
 * event delivers a new collection that is moved onto the UI thread and swapped in, which also
 * retitles the window and selects the first entry. Selecting an entry raises PreviewDocument,
 * which decides how that entry reaches the preview control.
 */
using log4net;
using braraVio.Interop.Data;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;

namespace braraVio.Preview.ViewModels
{
    /// <summary>
    /// Derives from MarshalByRefObject so it can be referenced across application-domain boundaries
    /// through a proxy.
    /// </summary>
    public class PreviewViewModel : MarshalByRefObject, INotifyPropertyChanged
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private bool _alwaysOnTop;
        private Interop.Data.Application _application;
        private ObservableCollection<IViewModelBase> _documents;

        private IViewModelBase _selectedDocument;

        public DatabaseManager _databaseManager { get; set; }

        private bool _updateRequested;

        private string _windowTitle;

        #region constructor
        public PreviewViewModel(Interop.Data.Application application, DatabaseManager databaseManager)
        {
            this._databaseManager = databaseManager;

            _application = application;

            OnStartUp();
        }

        /// <summary>
        /// Creates only an empty list; without a DatabaseManager, the UpdateRequested and
        /// AlwaysOnTop setters, which write through to it, cannot be used.
        /// </summary>
        public PreviewViewModel() => Documents = new ObservableCollection<IViewModelBase>();
        #endregion

        #region attributes
        public bool UpdateRequested
        {
            get => _updateRequested;
            // Notifies even when the value is unchanged and always writes the value back to the
            // manager.
            set
            {
                _updateRequested = value;
                _databaseManager.UpdateRequested = _updateRequested;
                NotifyPropertyChanged("UpdateRequested");
            }
        }

        public bool AlwaysOnTop
        {
            get => _alwaysOnTop;
            set
            {
                _alwaysOnTop = value;
                _databaseManager.AlwaysOnTop = _alwaysOnTop;
                NotifyPropertyChanged("AlwaysOnTop");
            }
        }

        public ObservableCollection<IViewModelBase> Documents
        {
            get => _documents;
            set
            {
                if (_documents == value)
                {
                    return;
                }

                _documents = value;
                NotifyPropertyChanged("Documents");
            }
        }

        public IViewModelBase SelectedDocument
        {
            get => _selectedDocument;
            set
            {
                // A null assignment is ignored, so an empty replacement list leaves the previous
                // entry selected.
                if (value == null)
                {
                    return;
                }

                if (_selectedDocument == value)
                {
                    return;
                }

                _selectedDocument = value;
                NotifyPropertyChanged("SelectedDocument");
                // PreviewDocument is computed in its getter, so announcing it here makes bindings
                // fetch the new preview.
                NotifyPropertyChanged("PreviewDocument");
            }
        }

        /// <summary>
        /// The selected entry as the preview control takes it: a linked file by its path, a stored
        /// one by name and bytes, saved to disk first where its type must be (MustSavedOnDisk).
        /// </summary>
        public PreviewDocument PreviewDocument
        {
            get
            {
                var document = _selectedDocument;
                // The checks run in order. No selection, zero size or a forbidden type gives the
                // empty preview, so a placeholder or URL entry (both size 0) never reaches the
                // later branches. A linked file is passed by path before any save is considered;
                // otherwise a stored attachment named "Invoice" with ".pdf" is passed as
                // "Invoice.pdf" with its bytes.
                if (document == null || document.SizeInBytes == 0 || !document.PreviewAllowed)
                    return PreviewDocument.Empty;
                if (document.IsLinkedDocument)
                    return new PreviewDocument { Name = document.FilePath };
                if (document.MustSavedOnDisk(document.FileExtension))
                    return new PreviewDocument { Name = document.SaveOnTempPath(document.FileExtension) };
                return new PreviewDocument { Name = document.FieldName + document.FileExtension, Bytes = document.GetBytesFromInternalDocument() };
            }
        }

        public string WindowTitle
        {
            get => _windowTitle;
            set
            {
                if (_windowTitle != value)
                {
                    _windowTitle = value;
                    NotifyPropertyChanged("WindowTitle");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Methods

        public void OnStartUp()
        {
            if (_log.IsInfoEnabled)
            {
                _log.Info("Import of databasemanager satisfied");
            }

            // The settings come from the manager first; the setters write the same values back and
            // notify the bindings.
            UpdateRequested = _databaseManager.UpdateRequested;
            AlwaysOnTop = _databaseManager.AlwaysOnTop;

            // Events are hooked before the manager is woken, so a change it raises while waking
            // already reaches ReplaceDocuments.
            EnableEvents();

            LoadDocuments();
        }

        /// <summary>
        ///     Notify Property Changed event
        /// </summary>
        public void NotifyPropertyChanged(string name)
        {
            // Copies the delegate first, so a handler removed on another thread between the check
            // and the call does not lead to a null call.
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Enables events in databasemanager
        /// </summary>
        private void EnableEvents()
        {
            _databaseManager.ActiveTableLayoutChanged += OnActiveTableLayoutChanged;
            _databaseManager.RecordChanged += OnRecordChanged;

            if (_log.IsInfoEnabled)
            {
                _log.Info("Events of databasemanager enabled");
            }
        }

        /// <summary>
        ///     Reads the record from the braraVio API and creates view models.
        /// </summary>
        private void LoadDocuments()
        {
            if (_log.IsInfoEnabled)
            {
                _log.Info("Loading documents for active table");
            }

            _databaseManager.WakeUp();

            if (_log.IsInfoEnabled)
            {
                _log.Info("Documents for active table loaded");
            }
        }
        /// <summary>
        ///     Sets the window title.
        /// </summary>
        private void SetWindowTitle(IViewModelBase firstDocument)
        {
            var first = firstDocument;
            if (first != null)
            {
                // Exact type checks: subclasses such as ErrorViewModel take the last branch, where
                // GetSubject returns an empty string and the title becomes " - " followed by the
                // window title.
                if (first.GetType() == typeof(EmptyFieldViewModel))
                {
                    WindowTitle = Resources.Localization.Strings.DocumentNotFoundTitel + " - " + Resources.Localization.Strings.WindowTitle;
                }
                else if (first.GetType() == typeof(WarningViewModel))
                {
                    WindowTitle = string.Format("{0} - " + Resources.Localization.Strings.WindowTitle, ((WarningViewModel)(object)first).WarningMessage);
                }
                else
                {
                    WindowTitle = string.Format("{0} - " + Resources.Localization.Strings.WindowTitle, first.GetSubject());
                }
            }
            else
            {
                WindowTitle = Resources.Localization.Strings.WindowTitle;
            }

            if (_log.IsInfoEnabled)
            {
                _log.InfoFormat("Windows title set to \"{0}\"", WindowTitle);
            }
        }


        private void OnActiveTableLayoutChanged(object sender, PreviewChangedEventArgs e)
        {
            InvokeReplaceDocuments(e.DocumentFields);
        }

        private void OnRecordChanged(object sender, PreviewChangedEventArgs e)
        {
            InvokeReplaceDocuments(e.DocumentFields);
        }

        private void InvokeReplaceDocuments(ObservableCollection<IViewModelBase> documents)
        {
            // Manager events may arrive on another thread; Invoke runs the replacement on the UI
            // dispatcher and blocks the caller until it finishes.
            if (!System.Windows.Application.Current.Dispatcher.CheckAccess())
            {
                System.Windows.Application.Current.Dispatcher.Invoke(() =>
                                                    {
                                                        ReplaceDocuments(documents);
                                                    });
            }
            else
            {
                ReplaceDocuments(documents);
            }
        }

        private void ReplaceDocuments(ObservableCollection<IViewModelBase> docs)
        {
            if (_log.IsDebugEnabled)
            {
                _log.Debug("Entering...");
            }

            // The new list is set before the title and the selection, so the first entry is taken
            // from the list now displayed; selecting it then raises PreviewDocument.
            Documents = docs;
            SetWindowTitle(docs.FirstOrDefault());

            SelectedDocument = docs.FirstOrDefault();

            if (_log.IsDebugEnabled)
            {
                _log.Debug("Leaving...");
            }
        }


        #endregion
    }
}
