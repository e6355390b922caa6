/*
 * Stands in for a document field that holds no document: every file member answers with an empty
 * string, zero, false or an empty byte array, and DoVerb does nothing. Only the field name, table
 * name, selection state and a not-found picture carry content. FieldName is virtual so
 * ErrorViewModel can show its own text, and because SizeInBytes is 0 the preview stays empty even
 * though PreviewAllowed is true.
 */
using braraVio.Preview.Commands;
using braraVio.Preview.FileOperations;
using braraVio.Preview.Properties;
using braraVio.Preview.Resources.Localization;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace braraVio.Preview.ViewModels
{
    public class EmptyFieldViewModel : IViewModelBase
    {
        /// <summary>
        /// Null when the parameterless constructor is used; TableDisplayName then falls back to the
        /// no-table text.
        /// </summary>
        private readonly TableChangedWrapper _relay;
        private bool _isSelected;

        #region constructor
        public EmptyFieldViewModel(TableChangedWrapper table)
        {
            OpenCommand = new OpenCommand();

            this._relay = table;

            this.CopyCommand = new CopyCommand(this);
        }

        public EmptyFieldViewModel()
        {
            OpenCommand = new OpenCommand();

            this.CopyCommand = new CopyCommand(this);

        }
        #endregion

        /// <summary>
        /// Virtual so derived placeholders can replace the localized not-found title.
        /// </summary>
        public virtual string FieldName => Strings.DocumentNotFoundTitel;

        public byte[] GetBytesFromInternalDocument() => new byte[0];

        public string FileExtension => string.Empty;

        /// <summary>
        /// Returns the size of the attachment in bytes.
        /// </summary>
        public long SizeInBytes => 0;

        public string CreationTime => string.Empty;

        public string DisplayType => string.Empty;

        public string DocumentType => string.Empty;

        public void DoVerb()
        {
        }

        public string FilePath => string.Empty;

        public string GetSubject() => string.Empty;

        public bool IsEmbeddedDocument => false;

        public bool IsLinkedDocument => false;

        public bool IsPackedDocument => false;

        public string SizeAsFormattedString => string.Empty;

        public string ModificationTime => string.Empty;

        public bool CanAccess => false;

        public ImageSource Image
        {
            // Builds a new ImageSource on each read: the FileNotFound1 resource bitmap is encoded
            // as PNG into a memory stream, which then feeds a WPF BitmapImage.
            get
            {
                using (var emptyImage = Properties.Resources.FileNotFound1)
                {
                    var stream = new MemoryStream();

                    emptyImage.Save(stream, ImageFormat.Png);
                    // Save leaves the stream positioned at its end; rewinding lets the decoder
                    // read the PNG from its first byte.
                    stream.Seek(0, SeekOrigin.Begin);

                    var image = new BitmapImage();

                    image.BeginInit();
                    image.StreamSource = stream;
                    image.EndInit();


                    return image;
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public ICommand CopyCommand { get; set; }

        public bool IsSelected
        {
            get => _isSelected;
            set
            {
                // Raises PropertyChanged only on a real change, so setting the same value twice
                // notifies once.
                if (_isSelected != value)
                {
                    _isSelected = value;
                    NotifyPropertyChanged("IsSelected");
                }
            }
        }

        public bool PreviewAllowed { get => true; }

        public ICommand OpenCommand { get; set; }

        public string SaveOnTempPath(string fileExtension, string tmpDir, string tmpFileName) => string.Empty;

        public bool MustSavedOnDisk(string fileExtension) => false;

        public byte[] GetBytesFromExternalDocument(string filePath) => new byte[0];

        public string TableDisplayName => _relay == null ? Strings.NoTableTitle : _relay.DisplayName;

        public bool IsUrl => false;

        protected void NotifyPropertyChanged(string propertyName) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
}
