/*
 * Presents one document stored inside a database field to a WPF view. The constructor rejects a
 * null document or bad-file list, then copies the document's type, times, field name, default
 * extension, user type and size into fields and evaluates the record's subject. Display properties
 * read those copies, while byte reads, saving and DoVerb go back to the held Document. Callers ask
 * MustSavedOnDisk whether an extension needs a temporary file, then call SaveOnTempPath or
 * SaveOnTempPathWithUsefullName, which write under a fixed folder in the user's temp path. The
 * linked-document members answer as for a document with no outside path.
 */
using log4net;
using braraVio.Interop.DbServer;
using braraVio.Preview.Commands;
using braraVio.Preview.Resources.Localization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Input;
using System.Windows.Media;

namespace braraVio.Preview.ViewModels
{
    public class InternalDocumentViewModel: INotifyPropertyChanged, IViewModelBase
    {
        /// <summary>
        /// Default subfolder of the temp path and default base name, used by SaveOnTempPath when
        /// its arguments are null; the folder is also used by SaveOnTempPathWithUsefullName.
        /// </summary>
        private const String TempDir = "braraVioDocumentPreviewTemp";
        private const String TempBaseFileName = "braraVioDocumentPreviewTempFile";
        /// <summary>
        /// Two-decimal number format for the KB, MB and GB values in SizeAsFormattedString.
        /// </summary>
        private const String Format = "{0:N2}";
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Extensions that must be written to disk before preview; after InitViewModel this always
        /// holds ".xml".
        /// </summary>
        private IEnumerable<String> _badFilesTypes;
        private Boolean _canPreviewAll;
        private DateTime _creationTime;
        private Document _document;
        private OrgDbDocTypesEnum _documentType;
        private String _fieldName;
        private String _fieldSubject;
        private String _fileExtension;
        private Boolean _isSelected;
        private DateTime _modificationTime;
        private TableChangedWrapper _relay;
        private long _sizeInBytes;
        private string _userType;

        /// <summary>
        /// Both null checks run before any field is set, so a rejected call leaves no half-built
        /// object. relay may be null, and TableDisplayName then returns an empty string.
        /// </summary>
        public InternalDocumentViewModel(Document document, IEnumerable<String> badFiles, bool canPreviewAll, TableChangedWrapper relay)
        {
            if (document == null)
            {
                if (Log.IsFatalEnabled)
                {
                    Log.Fatal("Parameter \"document\" is null - aborting request");
                }
                throw new ArgumentNullException("document");
            }
            if (badFiles == null)
            {
                if (Log.IsFatalEnabled)
                {
                    Log.Fatal("Parameter \"badFiles\" is null - aborting request");
                }
                throw new ArgumentNullException("badFiles");
            }
            InitViewModel(document, badFiles, canPreviewAll, relay);
            // The commands are created after InitViewModel, so CopyCommand receives this instance
            // with its fields already filled.
            OpenCommand = new OpenCommand();
            CopyCommand = new CopyCommand(this);
        }
        
        public ICommand OpenCommand { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;

        public string FieldName
        {
            get
            {
                if (Log.IsInfoEnabled)
                {
                    Log.InfoFormat("Fieldname requested: \"{0}\"", _fieldName);
                }
                return _fieldName;
            }
        }

        public long SizeInBytes
        {
            get
            {
                return _sizeInBytes;
            }
        }

        /// <summary>
        /// Picks the largest unit whose threshold the size passes and divides in whole numbers
        /// before formatting. For example, 2048 bytes is not above 1024·1024 but is at least 1024,
        /// so it becomes 2048/1024 = 2, shown as "2.00 KB" in a culture using a dot. Exactly
        /// 1048576 bytes is not above the MB threshold, so it shows as 1024 KB; 500 bytes stays
        /// "500 Bytes".
        /// </summary>
        public string SizeAsFormattedString
        {
            get
            {
                long SizeInBytes = _sizeInBytes;
                try
                {
                    String readable = "0 Bytes";
                    if (SizeInBytes > 1024L * 1024L * 1024L)
                        readable = String.Format(Format, SizeInBytes / (1024 * 1024 * 1024)) + " GB";
                    else if (SizeInBytes > 1024 * 1024L)
                        readable = String.Format(Format, SizeInBytes / (1024 * 1024)) + " MB";
                    else if (SizeInBytes >= 1024L)
                        readable = String.Format(Format, SizeInBytes / 1024) + " KB";
                    else
                        readable = SizeInBytes + " Bytes";
                    if (Log.IsInfoEnabled)
                    {
                        Log.Info(String.Format("Display filesize requested: {0}", readable));
                    }
                    return readable;
                }
                catch (Exception ex)
                {
                    if (Log.IsErrorEnabled)
                    {
                        Log.Error("Exception while calculating size {0}", ex);
                    }
                    // Any exception during formatting yields the localized unknown text instead of
                    // reaching the caller.
                    return Strings.TypeOfUnknown;
                }
            }
        }

        /// <summary>
        /// Reads the whole stored document from offset 0 for its Size; the cast assumes ReadData
        /// returns a byte array.
        /// </summary>
        public byte[] GetBytesFromInternalDocument()
        {
            var result = (byte[])_document.ReadData(0, _document.Size);
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("Bytes from embedded document requested for field \"{0}\"", FieldName);
            }
            return result;
        }

        /// <summary>
        /// An internal document has no outside file, so this ignores filePath, logs a warning and
        /// returns an empty array.
        /// </summary>
        public byte[] GetBytesFromExternalDocument(string filePath)
        {
            if (Log.IsWarnEnabled)
            {
                Log.Warn("Bytes from external document requested - this is an internal document - aborting request");
            }
            return new byte[0];
        }

        /// <summary>
        /// Uses an exact, case-sensitive match against the list, so the extension must include its
        /// leading dot and match the case: ".xml" matches but ".XML" does not.
        /// </summary>
        public Boolean MustSavedOnDisk(String fileExtension)
        {
            var result = _badFilesTypes.Contains(fileExtension);
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("Filetype \"{0}\" must be saved temporarily on disk: {1}", fileExtension, result ? "yes": "no");
            }
            return result;
        }

        /// <summary>
        /// Null arguments fall back to the default folder and base name. The extension is appended
        /// directly, so it needs its dot: (".pdf", null, null) gives
        /// &lt;temp&gt;\braraVioDocumentPreviewTemp\braraVioDocumentPreviewTempFile.pdf. The folder
        /// is created if it is missing.
        /// </summary>
        public String SaveOnTempPath(String fileExtension, String tmpDir, String tmpFileName)
        {
            String tempPath = Path.Combine(Path.GetTempPath(), (tmpDir ?? TempDir));
            String fileName = String.Format("{0}{1}", (tmpFileName ?? TempBaseFileName), fileExtension);

            if (!Directory.Exists(tempPath))
            {
                Directory.CreateDirectory(tempPath);
            }
            var result = Path.Combine(tempPath, fileName);
            try
            {
                // If the first save throws for any reason, one retry writes to a second fixed name
                // in the same folder; a failure there propagates to the caller.
                _document.SaveAs(result, 0);
            }
            catch
            {
                result = Path.Combine(tempPath, "braraVioDocumentPreviewTempFile1" + fileExtension);
                _document.SaveAs(result, 0);
            }
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("File saved under \"{0}\"", result);
            }
            return result;
        }

        /// <summary>
        /// Builds the file name from the table's default-file expression when it is present and
        /// parses, otherwise "File" plus the record OID. Characters not valid in a file name are
        /// replaced before saving.
        /// </summary>
        public String SaveOnTempPathWithUsefullName(String fileExtension)
        {
            String fileName = String.Empty;
            String tempPath = Path.Combine(Path.GetTempPath(), TempDir);

            // The owning table is two parents up from the document's field; its properties may
            // hold the file-name expression.
            Table table = _document.Field.Parent.Parent;
            if (table.Properties.IsItem("OrgDataLinkedDocDefaultFilePrq"))
            {
                String itemexpression = (String) table.Properties["OrgDataLinkedDocDefaultFilePrq"].Value;
                Parser parser = table.Parent.Parent.Parser;

                int position;
                // The expression is evaluated only when CheckExpression returns non-zero; its
                // result is taken in display format and passed through ToSafeFileName.
                if (parser.CheckExpression(itemexpression, out position) != 0)
                {
                    fileName = ToSafeFileName((String)parser.CreateRequest(itemexpression, OrgDbCreateRequestEnum.OrgDbCreateRequestSimple).Evaluate(OrgDbFieldEvalModesEnum.OrgDbFieldEvalModeDisplayFormat));
                }
            }
            // Reached when the property is absent, the check fails or the cleaned name is null or
            // empty; record OID 42 gives "File42".
            if (String.IsNullOrEmpty(fileName))
            {
                fileName = String.Format("File{0}", _document.RecordOid);
            }
            // Appends the default extension read from the document at construction, so "File42"
            // becomes "File42.pdf".
            fileName = String.Format("{0}{1}",fileName, FileExtension);

            if (!Directory.Exists(tempPath))
            {
                Directory.CreateDirectory(tempPath);
            }
            var result = Path.Combine(tempPath, fileName);
            // Unlike SaveOnTempPath, there is no retry here; a failing SaveAs throws to the
            // caller.
            _document.SaveAs(result, 0);
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("File saved under \"{0}\"", result);
            }
            return result;
        }

        /// <summary>
        /// Resolved through IconProvider on every read, passing this view model.
        /// </summary>
        public ImageSource Image
        {
            get
            {
                return IconProvider.GetImage(this);
            }
        }

        /// <summary>
        /// Internal documents are never linked, have no file path and are never URLs, so these
        /// members return fixed values.
        /// </summary>
        public Boolean IsLinkedDocument
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Embedded and packed are checked against the type copied at construction. Any other type
        /// makes both false, and DisplayType then falls through to the unknown text.
        /// </summary>
        public Boolean IsEmbeddedDocument
        {
            get
            {
                return _documentType == OrgDbDocTypesEnum.OrgDbDocTypeEmbedded;
            }
        }

        public Boolean IsPackedDocument
        {
            get
            {
                return _documentType == OrgDbDocTypesEnum.OrgDbDocTypePacked;
            }
        }

        public String FilePath
        {
            get
            {
                return string.Empty;
            }
        }

        public String FileExtension
        {
            get
            {
                return _fileExtension;
            }
        }

        /// <summary>
        /// PropertyChanged is raised only when the value actually changes, so setting the same
        /// value twice notifies once.
        /// </summary>
        public bool IsSelected
        {
            get
            {
                return _isSelected;
            }
            set
            {
                if (_isSelected != value)
                {
                    _isSelected = value;
                    NotifyPropertyChanged("IsSelected");
                }
            }
        }

        /// <summary>
        /// A document whose extension starts with "{" reports the localized unknown OLE object text
        /// instead of its user type.
        /// </summary>
        public String DocumentType
        {
            get
            {
                if (!CanAccess)
                {
                    if (Log.IsInfoEnabled)
                    {
                        Log.Info("DocumentType requested - \"unknown ole-object\"");
                    }
                    return Strings.TypeOfUnknownOle;
                }
                if (Log.IsInfoEnabled)
                {
                    String si = string.Format("DocumentType requested - \"{0}\"", _userType);
                    Log.Info(si);
                }
                return _userType;
            }
        }

        /// <summary>
        /// Uses a day-first, 24-hour pattern with no seconds; ModificationTime uses the same
        /// pattern.
        /// </summary>
        public String CreationTime
        {
            get
            {
                var creationTimeFormatted = _creationTime.ToString("dd.MM.yyyy HH:mm");
                if (Log.IsInfoEnabled)
                {
                    Log.InfoFormat("Creatiom time requested - {0}", creationTimeFormatted);
                }
                return creationTimeFormatted;
            }
        }

        public String ModificationTime
        {
            get
            {
                var modificationTimeFormatted = _modificationTime.ToString("dd.MM.yyyy HH:mm");
                if (Log.IsInfoEnabled)
                {
                    Log.InfoFormat("Modification time requested - {0}", modificationTimeFormatted);
                }
                return modificationTimeFormatted;
            }
        }

        /// <summary>
        /// Embedded takes precedence over packed. For an embedded document that cannot be accessed,
        /// the extension (the brace string) is appended to the embedded label after " - ".
        /// </summary>
        public String DisplayType
        {
            get
            {
                if (IsEmbeddedDocument)
                {
                    String displayType = Strings.InternalEmbedded;
                    if (!CanAccess)
                    {
                        if (Log.IsInfoEnabled)
                        {
                            Log.InfoFormat("{0} - \"internal(Embedded) - Unknown ole-object\"", "Document display type requested - ");
                        }
                        displayType += string.Format(" - {0}", FileExtension);
                    }
                    else if (Log.IsInfoEnabled)
                    {
                        Log.InfoFormat("{0} - \"internal(Embedded)\"", "Document display type requested - ");
                    }
                    return displayType;
                }
                if (IsPackedDocument)
                {
                    if (Log.IsInfoEnabled)
                    {
                        Log.InfoFormat("{0} - \"internal(Packed)\"", "Document display type requested - ");
                    }
                    return Strings.InternalPacked;
                }
                if (Log.IsInfoEnabled)
                {
                    Log.InfoFormat("{0} - \"Unknown file type\"", "Document display type requested - ");
                }
                return Strings.TypeOfUnknown;
            }
        }

        public String GetSubject()
        {
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("Itemexpression requested - \"{0}\"", _fieldSubject);
            }
            return _fieldSubject;
        }

        public void DoVerb()
        {
            _document.DoVerb2(OrgDbStdVerbsEnum.OrgDbStdVerbPrimary);
        }

        /// <summary>
        /// An extension starting with "{" marks an OLE object whose type could not be resolved;
        /// every other extension counts as accessible, including an empty one.
        /// </summary>
        public Boolean CanAccess
        {
            get
            {
                if (FileExtension.StartsWith("{"))
                {
                    if (Log.IsWarnEnabled)
                    {
                        Log.WarnFormat("Unknown ole-document - GUID: \"{0}\"", FileExtension);
                    }
                    return false;
                }
                if (Log.IsInfoEnabled)
                {
                    Log.Info("We can grab the internal document");
                }
                return true;
            }
        }

        /// <summary>
        /// True when full preview is granted or the extension is .pdf, .eml or .msg in any letter
        /// case, since each is lowered before comparing.
        /// </summary>
        public Boolean PreviewAllowed
        {
            get
            {
                bool result = _canPreviewAll || FileExtension.ToLower() == ".pdf" || FileExtension.ToLower() == ".eml" || FileExtension.ToLower() == ".msg";

                if (Log.IsInfoEnabled)
                {
                    Log.InfoFormat("User can preview all: {0}", result ? "yes" : "no");
                }
                return result;
            }
        }

        /// <summary>
        /// Returns an empty string when no relay was given.
        /// </summary>
        public string TableDisplayName
        {
            get
            {
                if (_relay == null)
                    return string.Empty;
                return _relay.DisplayName;
            }
        }

        public Boolean IsUrl
        {
            get
            {
                return false;
            }
        }

        public ICommand CopyCommand { get; set; }

        /// <summary>
        /// Takes a snapshot of the document's properties; later changes to the document are not
        /// seen by the display properties, which read these fields.
        /// </summary>
        private void InitViewModel(Document document, IEnumerable<String> badFiles, bool canPreviewAll, TableChangedWrapper relay)
        {
            _document = document;
            _badFilesTypes = badFiles;
            // Append with ToList builds a new list, so the caller's sequence is left unchanged
            // while this instance always treats ".xml" as a disk-only type.
            if (!badFiles.Contains(".xml"))
            {
                _badFilesTypes = _badFilesTypes.Append(".xml").ToList();
            }
            _canPreviewAll = canPreviewAll;
            _documentType = document.Type;
            _creationTime = document.CreationTime;
            _modificationTime = document.ModificationTime;
            _fieldName = document.Field.Name;
            _fileExtension = document.get_DefaultExtension();
            _userType = document.UserType;
            _relay = relay;
            // SetSubject may fall back to FieldName, so _fieldName has to be set before this call.
            SetSizeInBytes(document);
            SetSubject(document);
        }

        /// <summary>
        /// Replaces each invalid file-name character with an underscore by splitting on those
        /// characters and joining with "_", so "A/B:C" gives "A_B_C". A result made only of dots,
        /// or an empty one, returns empty so the caller falls back to the OID name; null passes
        /// through as null.
        /// </summary>
        private static String ToSafeFileName(String name)
        {
            if (name == null)
            {
                return null;
            }
            String safe = String.Join("_", name.Split(Path.GetInvalidFileNameChars()));
            return safe.Trim('.').Length == 0 ? String.Empty : safe;
        }

        private void SetSizeInBytes(Document doc)
        {
            _sizeInBytes = doc.Size;
            if (Log.IsInfoEnabled)
            {
                Log.InfoFormat("Document size in bytes: {0}", _sizeInBytes);
            }
        }

        /// <summary>
        /// When the table has an ItemExpression, it is parsed and evaluated for the current record;
        /// without one, the field name is used. Any exception, including a null expression value or
        /// a null result, leaves the subject empty.
        /// </summary>
        private void SetSubject(Document doc)
        {
            try
            {
                Table currentTable = doc.Field.Parent.Parent;
                if (currentTable.Properties.IsItem("ItemExpression"))
                {
                    String expression = currentTable.Properties["ItemExpression"].Value.ToString();
                    _fieldSubject = currentTable.Parent.Parent.Parser.CreateRequest(expression).Evaluate().ToString();
                    if (Log.IsInfoEnabled)
                    {
                        Log.InfoFormat("ItemExpression for current record evaluated: \"{0}\"", _fieldSubject);
                    }
                }
                else
                {
                    _fieldSubject = FieldName;
                }
            }
            catch (Exception ex)
            {
                if (Log.IsInfoEnabled)
                {
                    Log.Info("Exception while evaluating itemexpression for current record - setting itemexpression to empty string");
                }
                if (Log.IsErrorEnabled)
                {
                    Log.ErrorFormat("Exception while evaluating itemexpression for current record: {0}", ex);
                }
                _fieldSubject = String.Empty;
            }
        }

        /// <summary>
        /// The handler is copied to a local first so that an unsubscribe between the null check and
        /// the call cannot cause a null invocation.
        /// </summary>
        protected void NotifyPropertyChanged(String propertyName)
        {
            PropertyChangedEventHandler propertyChanged = PropertyChanged;
            if (propertyChanged == null)
            {
                return;
            }
            var propertyChangedEventArgs = new PropertyChangedEventArgs(propertyName);
            propertyChanged(this, propertyChangedEventArgs);
        }
    }
}
