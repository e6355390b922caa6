/*
 * Presents an attachment stored in the record, supplied as a PdfAttachment, for the preview list.
 * The constructor copies the attachment's metadata into fields once but keeps the object itself
 * for its bytes. SaveOnTempPath writes those bytes to a fixed temporary file and records its path,
 * which is what FilePath and DoVerb use; before that FilePath is null and DoVerb does nothing.
 * Selection changes go through SetProperty, which raises PropertyChanged only on a real change.
 */
using braraVio.Interop.DbServer;
using braraVio.Preview.Commands;
using braraVio.Preview.Models.DTO;
using braraVio.Preview.Properties;
using braraVio.Preview.Resources.Localization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace braraVio.Preview.ViewModels
{
    public class PdfAttachmentViewModel : INotifyPropertyChanged, IViewModelBase
    {
        private const string Format = "{0:N2}";

        private OrgDbDocTypesEnum _documentType;

        /// <summary>
        /// Extensions viewable without the preview-all permission; PreviewAllowed lowercases the
        /// extension first, so ".PDF" matches.
        /// </summary>
        private readonly List<string> _previewAllowedExtensions = new List<string> { ".pdf", ".doc", ".docx", ".xls", ".xlsx", ".bmp", ".jpg", ".xml" };

        /// <summary>
        /// Extensions whose content must be written to a file before previewing; it always includes
        /// ".xml", which InitViewModel adds if absent.
        /// </summary>
        private IEnumerable<string> _badFilesTypes;
        private bool _canPreviewAll;
        private DateTime _creationTime;
        private PdfAttachment _pdfAttachment;

        private string _fieldName;
        private string _fieldSubject;
        private string _fileExtension;

        private bool _isSelected;

        private DateTime _modificationTime;

        private TableChangedWrapper _relay;
        private long _sizeInBytes;
        private string _userType;

        private const string AttTempDir = "braraVioAttachmentPreviewTempDir";

        private const string AttTempFile = "braraVioAttachmentPreviewTempFile";

        #region IViewModelBase

        /// <summary>
        /// Null until SaveOnTempPath runs; afterwards it holds the path of the temporary copy.
        /// </summary>
        private string _filePath;

        public event PropertyChangedEventHandler PropertyChanged;

        public bool IsLinkedDocument => false;

        public bool IsEmbeddedDocument => _documentType == OrgDbDocTypesEnum.orgDbOLEEmbedded;

        public bool IsPackedDocument => _documentType == OrgDbDocTypesEnum.orgDbOLEPackage;

        public bool IsSelected
        {
            get => _isSelected;
            set
            {
                this.SetProperty(ref _isSelected, value);
            }
        }

        public bool CanAccess
        {
            get
            {
                // An extension beginning with "{" marks the attachment as not accessible, which
                // changes what DocumentType and DisplayType show.
                if (FileExtension.StartsWith("{")) return false;

                return true;
            }
        }


        public bool PreviewAllowed => _canPreviewAll || _previewAllowedExtensions.Contains(FileExtension.ToLower());



        public ICommand OpenCommand { get; set; }

        public bool IsUrl => false;

        public string FieldName => _fieldName;

        public string FilePath => _filePath;

        public string FileExtension => _fileExtension;

        public string DocumentType
        { get => CanAccess ? _userType : Strings.TypeOfUnknownOle; }

        /// <summary>
        /// "HH" is the 24-hour clock, so 14:30 and 02:30 are told apart. The value comes from a
        /// UTC time and is converted to local time.
        /// </summary>
        public string CreationTime => _creationTime.ToLocalTime().ToString("dd.MM.yyyy HH:mm");

        public string ModificationTime => _modificationTime.ToLocalTime().ToString("dd.MM.yyyy HH:mm");

        public string DisplayType
        {
            get
            {
                // An embedded document that is not accessible gets its raw extension appended to
                // the caption; packed documents get their own caption, and any other type gets the
                // unknown text.
                if (IsEmbeddedDocument)
                {
                    var res = Strings.InternalEmbedded;
                    if (!CanAccess)
                    {
                        res += $" - {FileExtension}";
                    }

                    return res;
                }

                return IsPackedDocument ? Strings.InternalPacked : Strings.TypeOfUnknown;
            }
        }

        public string TableDisplayName => _relay == null ? string.Empty : _relay.DisplayName;

        public string SizeAsFormattedString
        {
            get
            {
                var sizeInBytes = _sizeInBytes;
                try
                {
                    var size = "0 Bytes";

                    // Same thresholds as the linked-file view: above 1073741824 bytes GB, above
                    // 1048576 MB, from 1024 KB, else plain bytes; 2621440 bytes gives "2.50 MB"
                    // under an English culture.
                    if (sizeInBytes > 1073741824)
                    {
                        size = string.Format(Format, sizeInBytes / 1024.0 / 1024 / 1024) + " GB";
                    }
                    else if (sizeInBytes > 1048576)
                    {
                        size = string.Format(Format, sizeInBytes / 1024.0 / 1024) + " MB";
                    }
                    else if (sizeInBytes >= 1024)
                    {
                        size = string.Format(Format, sizeInBytes / 1024.0) + " KB";
                    }
                    else
                    {
                        size = sizeInBytes + " Bytes";
                    }

                    return size;
                }
                catch (Exception)
                {
                    return Strings.TypeOfUnknown;
                }
            }
        }

        public ImageSource Image => IconProvider.GetImage(Properties.Resources.Attachment);

        /// <summary>
        /// Returns the size of the attachment in bytes.
        /// </summary>
        public long SizeInBytes => _sizeInBytes;

        public ICommand CopyCommand { get; set; }

        public void DoVerb()
        {
            try
            {
                if (FilePath != null)
                    Process.Start(FilePath);
            }
            catch (Exception ex)
            {
                Task.Run(() => MessageBox.Show(ex.Message));
            }
        }

        /// <summary>
        /// Ignores the path and returns the stored bytes, like GetBytesFromInternalDocument.
        /// </summary>
        public byte[] GetBytesFromExternalDocument(string filePath) => _pdfAttachment.Data;

        public byte[] GetBytesFromInternalDocument() => _pdfAttachment.Data;

        public string GetSubject() => _fieldSubject;

        /// <summary>
        /// True when the extension is in the bad-type list, which makes PreviewViewModel pass the
        /// attachment as a saved file rather than as bytes.
        /// </summary>
        public bool MustSavedOnDisk(string fileExtension) => _badFilesTypes.Contains(fileExtension);


        public string SaveOnTempPath(string fileExtension, string tmpDir, string tmpFileName)
        {
            // tmpDir and tmpFileName are not used: the file always goes to
            // braraVioAttachmentPreviewTempDir under the temp folder and is named
            // braraVioAttachmentPreviewTempFile plus the extension, so each save with the same
            // extension replaces the previous copy.
            var tmpDirPath = Path.Combine(Path.GetTempPath(), AttTempDir);
            var tmpFileFullName = $"{AttTempFile}{fileExtension}";


            if (!Directory.Exists(tmpDirPath)) Directory.CreateDirectory(tmpDirPath);
            var tmpFileFullPath = Path.Combine(tmpDirPath, tmpFileFullName);

            try
            {
                // Null or empty data still produces a zero-length file, so the returned path
                // points to an existing file whenever no exception occurs.
                if (_pdfAttachment.Data != null && _pdfAttachment.Data.Length != 0)
                    File.WriteAllBytes(tmpFileFullPath, _pdfAttachment.Data);
                else
                    using (File.Create(tmpFileFullPath)) { }
            }
            catch (Exception)
            {
                // If writing fails (for example, the fixed file is still locked by the program
                // that opened it), the data is written to a file with an alternate fixed name
                // instead. This call can itself throw.
                tmpFileFullPath = Path.Combine(tmpDirPath, "braraVioAttachmentPreviewTempFile1" + fileExtension);
                File.WriteAllBytes(tmpFileFullPath, _pdfAttachment.Data ?? new byte[0]);
            }

            // Recording the path here is what lets DoVerb open the attachment.
            _filePath = tmpFileFullPath;

            return tmpFileFullPath;
        }

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null) =>
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));

        /// <summary>
        /// Returns false and raises nothing when the value is unchanged; CallerMemberName supplies
        /// the calling property's name, "IsSelected" here.
        /// </summary>
        protected virtual bool SetProperty<T>(ref T field, T newValue, [CallerMemberName] string propertyName = null)
        {
            if (EqualityComparer<T>.Default.Equals(field, newValue))
                return false;

            field = newValue;
            OnPropertyChanged(propertyName);
            return true;
        }

        #endregion

        #region constructor

        /// <summary>
        /// relay may be null, in which case TableDisplayName is empty; a null attachment or
        /// bad-type list throws.
        /// </summary>
        public PdfAttachmentViewModel(PdfAttachment pdfAttachment, IEnumerable<string> badFiles, bool canPreviewAll, TableChangedWrapper relay)
        {

            if (pdfAttachment == null) throw new ArgumentNullException(nameof(pdfAttachment));
            if (badFiles == null) throw new ArgumentNullException(nameof(badFiles));

            InitViewModel(pdfAttachment, badFiles, canPreviewAll, relay);

            OpenCommand = new OpenCommand();
            this.CopyCommand = new CopyCommand(this);
        }

        private void InitViewModel(PdfAttachment pdfAttachment, IEnumerable<string> badFiles, bool canPreviewAll, TableChangedWrapper relay)
        {
            _pdfAttachment = pdfAttachment;
            _badFilesTypes = badFiles;
            // Appending builds a new list and leaves the caller's sequence unchanged; if ".xml" is
            // already present, the caller's sequence is kept as is.
            if (!_badFilesTypes.Contains(".xml")) _badFilesTypes = _badFilesTypes.Append(".xml").ToList();
            _canPreviewAll = canPreviewAll;
            _relay = relay;

            _fieldName = pdfAttachment.FieldName;
            _fieldSubject = pdfAttachment.Subject;
            _fileExtension = pdfAttachment.FileExtension;
            _sizeInBytes = pdfAttachment.FileSize;
            // Times are stored in UTC and converted to local time only when formatted.
            _creationTime = pdfAttachment.CreationTimeUtc;
            _modificationTime = pdfAttachment.ModificationTimeUtc;
            _userType = pdfAttachment.UserType;
            _documentType = pdfAttachment.Type;

        }

        #endregion
    }
}
