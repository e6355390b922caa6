/*
 * Describes one mail attachment: its path, file name, optional FileInfo, icon, content id and the
 * template placeholder it was bound to. The constructors that take a path fill FileName and
 * FilePath even when the file does not exist, and leave AttachmentInfo null in that case.
 */
using System.IO;
using System.Windows.Media;

namespace braraVio.Components.HTMLEMails
{
      public class Attachment
      {
            public Attachment()
            {
            }

            public Attachment(string filePath)
            {
                  if (File.Exists(filePath))
                  {
                        AttachmentInfo = new FileInfo(filePath);
                  }

                  FileName = Path.GetFileName(filePath);
                  FilePath = filePath;
            }

            /// <summary>
            /// fileInfo must not be null; both names come from its FullName, so a relative path
            /// given to FileInfo ends up stored as an absolute one.
            /// </summary>
            public Attachment(FileInfo fileInfo)
            {
                  AttachmentInfo = fileInfo;
                  FileName = Path.GetFileName(fileInfo.FullName);
                  FilePath = fileInfo.FullName;
            }

            public Attachment(string filePath, string setInTemplate)
            {
                  if (File.Exists(filePath))
                  {
                        AttachmentInfo = new FileInfo(filePath);
                  }

                  FileName = Path.GetFileName(filePath);
                  FilePath = filePath;
                  SetInTemplate = setInTemplate;
            }

            public string FilePath { get; set; } = string.Empty;

            public string FileName { get; set; } = string.Empty;

            public string ImageSource { get; set; } = string.Empty;

            /// <summary>
            /// Get-only, and only the two-argument constructor sets it, so attachments built any
            /// other way keep the empty string.
            /// </summary>
            public string SetInTemplate { get; } = string.Empty;

            /// <summary>
            ///     Gets or sets the Attachment Information.
            /// </summary>
            /// <value>The attachment Information.</value>
            public FileInfo AttachmentInfo { get; set; }

            public string ContentID { get; set; }

            /// <summary>
            ///     Gets or sets the file icon.
            /// </summary>
            /// <value>
            ///     The icon.
            /// </value>
            public ImageSource Icon { get; set; }

            /// <summary>
            /// True only when the template marker begins with three percent signs; the default
            /// empty string gives false.
            /// </summary>
            public bool IsInternalDocument => SetInTemplate.StartsWith("%%%");
      }
}
