/*
 * Describes one previewable document item for binding. It exposes flags for how the document is
 * stored and accessed, display strings, size, image and commands. It also provides change
 * notification and operations that read its bytes or save it to a temporary path.
 */
using System.ComponentModel;
using System.Windows.Input;

namespace braraVio.Preview
{
    public interface IViewModelBase
    {
        bool IsLinkedDocument { get; }
        bool IsEmbeddedDocument { get; }
        bool IsPackedDocument { get; }
        bool IsSelected { get; set; }
        bool CanAccess { get; }
        bool PreviewAllowed { get; }
        bool IsUrl { get; }

        string FieldName { get; }
        string FilePath { get; }
        string FileExtension { get; }
        string DocumentType { get; }
        string CreationTime { get; }
        string ModificationTime { get; }
        string DisplayType { get; }
        string TableDisplayName { get; }
        string SizeAsFormattedString { get; }

        System.Windows.Media.ImageSource Image { get; }
        long SizeInBytes { get; }

        /// <summary>
        /// Both commands have setters, so the consumer can assign them after construction.
        /// </summary>
        ICommand OpenCommand { get; set; }
        ICommand CopyCommand { get; set; }

        event PropertyChangedEventHandler PropertyChanged;

        string GetSubject();
        /// <summary>
        /// tmpDir and tmpFileName default to null, so callers may pass only the extension.
        /// </summary>
        string SaveOnTempPath(string fileExtension, string tmpDir = null, string tmpFileName = null);
        bool MustSavedOnDisk(string fileExtension);
        byte[] GetBytesFromInternalDocument();
        byte[] GetBytesFromExternalDocument(string filePath);
        void DoVerb();
    }
}
