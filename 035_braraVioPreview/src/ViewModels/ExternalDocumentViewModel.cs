/*
 * Presents a document field that links to a file outside the database, either a local path or a
 * URL, for the preview list. The constructor normalizes the stored path and decides once whether
 * it is a URL. For a plain file it keeps a FileInfo that later properties read, and it evaluates
 * the record's subject through the field's table. Most getters branch on that URL flag, log their
 * result and return path, extension, type or size. DoVerb opens the target through Process.Start,
 * and SaveOnTempPath does nothing because the file is already on disk.
 */
using log4net;
using braraVio.Preview.ExternalDocuments;
using braraVio.Preview.FileOperations;
using braraVio.Preview.Properties;
using braraVio.Preview.Resources.Localization;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using braraVio.Preview.Commands;

namespace braraVio.Preview.ViewModels
{
    public class ExternalDocumentViewModel : IViewModelBase
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Two decimals with the current culture's separators, as in 1536 bytes giving "1.50 KB"
        /// under an English culture.
        /// </summary>
        private const string _format = "{0:N2}";
        private readonly bool _canPreviewAll;

        private readonly Interop.DbServer.Field _field;
        private readonly FileInfo _fileInfo;
        /// <summary>
        /// Set in the constructor; when true, _fileInfo stays null, so every path-based member
        /// checks this flag before touching _fileInfo.
        /// </summary>
        private readonly bool _isUrl;
        private readonly DocumentProperty _model;
        private readonly TableChangedWrapper _table;
        private readonly string _url = string.Empty;
        private string _fieldSubject = string.Empty;
        private bool _isSelected;

        #region Constructor
        public ExternalDocumentViewModel(DocumentProperty property, Interop.DbServer.Field field, bool canPreviewAll, TableChangedWrapper table)
        {
            _canPreviewAll = canPreviewAll;
            _model = property;
            _field = field;
            _table = table;
            this.CopyCommand = new CopyCommand(this);

            if (Uri.TryCreate(_model.FilePath, UriKind.Absolute, out var uri))
            {
                //Url could absolute
                if (!uri.IsUnc && uri.Scheme.ToLower() == "file")
                {
                    _model.FilePath = uri.LocalPath;
                }
            }

            // Anything the property marks as URL, and any UNC path such as \\server\share\a.pdf,
            // goes down the URL branch; only the rest gets a FileInfo.
            if (!property.IsUrl && (uri == null || !uri.IsUnc))
            {
                //No url and no unc file path
                _fileInfo = new FileInfo(_model.FilePath);
            }
            else
            {
                _url = _model.FilePath;
                _isUrl = true;
            }

            // Runs after _model is set because its fallback reads FieldName from the model.
            SetSubject();
            OpenCommand = new OpenCommand();
        }
        #endregion

        #region attributes

        public ICommand OpenCommand { get; set; }

        public bool IsLinkedDocument => true;

        public bool IsEmbeddedDocument => false;

        public bool IsPackedDocument => false;

        public bool IsSelected
        {
            get => _isSelected;
            set
            {
                if (_isSelected != value)
                {
                    _isSelected = value;
                    NotifyPropertyChanged("IsSelected");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public bool CanAccess
        {
            get
            {
                // A URL counts as accessible without any check; a file only when it exists at the
                // path.
                if (!_isUrl)
                {
                    var res = _fileInfo.Exists;
                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat("External file exits: {0}", res);
                    }

                    return res;
                }

                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("External file is an url: {0}", _url);
                }

                return true;
            }
        }

        public bool PreviewAllowed
        {
            get
            {
                // Without the preview-all permission only .pdf, .eml and .msg are allowed,
                // compared case-insensitively; a URL has an empty extension and so needs the
                // permission.
                var result = _canPreviewAll || FileExtension.ToLower() == ".pdf" || FileExtension.ToLower() == ".eml" || FileExtension.ToLower() == ".msg";
                if (_log.IsInfoEnabled) _log.InfoFormat($"User can preview all: {(result ? "yes" : "no")}");

                return result;
            }
        }

        public string FieldName
        {
            get
            {
                var name = _model.FieldName;
                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("Fieldname requested: \"{0}\"", name);
                }
                return name;
            }
        }

        public string FilePath
        {
            get
            {
                if (!_isUrl)
                {

                    var filePath = _fileInfo.FullName;
                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat("Filename requested: \"{0}\"", filePath);
                    }

                    return filePath;
                }

                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("Url requested: \"{0}\"", _url);
                }

                return _url;
            }
        }

        public string FileExtension
        {
            get
            {
                if (!_isUrl)
                {
                    var fileExtension = _fileInfo.Extension;
                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat("File extension requested: \"{0}\"", fileExtension);
                    }

                    return fileExtension;
                }

                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("File extension requested: File is url \"{0}\"", _url);
                }

                return string.Empty;
            }
        }

        public string DocumentType
        {
            get
            {
                if (!_isUrl)
                {
                    // Uses the path returned by FilePath to look up a display name for the file
                    // type.
                    var docType = FileInfoProvider.GetDisplayName(FilePath);
                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat("DocumentType requested - \"{0}\"", docType);
                    }

                    return docType;
                }
                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("DocumentType requested - \"Url\"");
                }

                // For a URL the type shown is its scheme, such as http or https.
                return new Uri(FilePath).Scheme;
            }
        }

        /// <summary>
        /// Day, month, four-digit year and 24-hour time of the model's value as stored, with no
        /// time-zone conversion.
        /// </summary>
        public string CreationTime => _model.CreationTime.ToString("dd.MM.yyyy HH:mm");

        public string ModificationTime
        {
            get
            {
                var value = _model.ModificationTime.ToString("dd.MM.yyyy HH:mm");
                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("Creatiom time requested - {0}", value);
                }

                return value;
            }
        }

        public string DisplayType => _isUrl ? _url : FilePath;

        public string GetSubject()
        {
            if (_log.IsInfoEnabled)
            {
                _log.InfoFormat("Itemexpression requested - \"{0}\"", _fieldSubject);
            }

            return _fieldSubject;
        }

        public ImageSource Image => IconProvider.GetImage(this);

        public string SizeAsFormattedString
        {
            get
            {
                // A URL has no size to show, so the unknown-type text is returned before any
                // calculation.
                if (_isUrl)
                {
                    return Strings.TypeOfUnknown;
                }

                string value;

                var fileSize = SizeInBytes;

                value = "0 Bytes";

                try
                {
                    // GB and MB use strict greater-than but KB uses >=, so exactly 1048576 bytes
                    // shows as "1,024.00 KB" and 1073741824 as "1,024.00 MB" under an English
                    // culture, while 1023 stays "1023 Bytes".
                    if (fileSize > 1073741824)
                    {
                        value = string.Format(_format, fileSize / 1024.0 / 1024 / 1024) + " GB";
                    }
                    else if (fileSize > 1048576)
                    {
                        value = string.Format(_format, fileSize / 1024.0 / 1024) + " MB";
                    }
                    else if (fileSize >= 1024)
                    {
                        value = string.Format(_format, fileSize / 1024.0) + " KB";
                    }
                    else
                    {
                        value = fileSize + " Bytes";
                    }

                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat(" filesize requested: {0}", value);
                    }

                    return value;
                }
                catch (Exception ex)
                {
                    if (_log.IsErrorEnabled)
                    {
                        _log.Error("Exception while calculating size {0}", ex);
                    }

                    return Strings.TypeOfUnknown;
                }
            }
        }

        public string SaveOnTempPath(string fileExtension, string tmpDir, string tmpFileName)
        {
            // Nothing is copied: the linked file already has a path, and PreviewViewModel hands
            // linked documents to the preview by FilePath before it would consider saving.
            if (_log.IsWarnEnabled)
            {
                _log.Warn("External file is already on disk");
            }

            return string.Empty;
        }

        /// <summary>
        /// Reads the length fresh from disk on each call; an inaccessible file or a URL reports 0,
        /// which PreviewViewModel treats as nothing to preview.
        /// </summary>
        public long SizeInBytes => !CanAccess || _isUrl ? 0 : new FileInfo(FilePath).Length;

        public bool MustSavedOnDisk(string fileExtension) => false;

        public byte[] GetBytesFromInternalDocument() => new byte[0];

        public byte[] GetBytesFromExternalDocument(string filePath)
        {
            // Reads whatever path the caller passes, not the model's own path; a URL yields an
            // empty array.
            return _isUrl ? new byte[0] : File.ReadAllBytes(filePath);
        }

        public void DoVerb()
        {
            try
            {
                if (_log.IsInfoEnabled)
                {
                    _log.InfoFormat("Open {0}", _model.FilePath);
                }

                // Starts the stored path or URL through Process.Start; a failure is logged and its
                // message box is shown from a pool task, so DoVerb returns without waiting for it
                // to be closed.
                Process.Start(_model.FilePath);
            }
            catch (Exception ex)
            {
                _log.Error(ex);
                Task.Run(() => MessageBox.Show(ex.Message));
            }
        }

        public string TableDisplayName => _table == null ? string.Empty : _table.DisplayName;

        public bool IsUrl => _isUrl;

        public ICommand CopyCommand { get; set; }

        #region private methods
        /// <summary>
        /// Takes the table two parents above the field. If that table defines an ItemExpression,
        /// the parser two parents above the table evaluates it for the current record; otherwise
        /// the field name serves as subject. Any exception leaves the subject empty, so
        /// construction never fails here.
        /// </summary>
        private void SetSubject()
        {
            try
            {
                var table = _field.Parent.Parent;
                if (table.Properties.IsItem("ItemExpression") == true)
                {
                    var str = table.Properties["ItemExpression"].Value.ToString();

                    _fieldSubject = table.Parent.Parent.Parser.CreateRequest(str).Evaluate().ToString();

                    if (_log.IsInfoEnabled)
                    {
                        _log.InfoFormat("ItemExpression for current record evaluated: \"{0}\"", _fieldSubject);
                    }
                }
                else
                {
                    _fieldSubject = FieldName;
                }
            }
            catch (Exception ex)
            {
                if (_log.IsInfoEnabled)
                {
                    _log.Info("Exception while evaluating itemexpression for current record - setting itemexpression to empty string");
                }

                if (_log.IsErrorEnabled)
                {
                    _log.ErrorFormat("Exception while evaluating itemexpression for current record: {0}", ex);
                }

                _fieldSubject = string.Empty;
            }
        }

        #endregion

        protected void NotifyPropertyChanged(String propertyName) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        #endregion
    }
}
