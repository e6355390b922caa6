/*
 * Turns an attachment path into display data: a name, the path itself and an icon resource path.
 * Paths starting with the "%%%" marker get a fixed name and the database icon.
 */
using System.IO;

namespace braraVio.Components.MailViewer
{
    public class Attachment
    {
        public string FilePath { get; } = string.Empty;
        public string FileName { get; } = string.Empty;
        public string ImageSource { get; } = string.Empty;
        public Attachment(string filePath)
        {
            // Length above three excludes the bare marker, so "%%%" alone takes the else branch
            // and shows as "%%%". A null path throws here.
            if (filePath.Length>3 && filePath.Substring(0,3) == "%%%")
            {
                FileName = "Anhang aus DB";
                FilePath = filePath;
                ImageSource = "Resources/wpf_open_database.png";
            }
            else
            {
                FileName = Path.GetFileName(filePath);
                FilePath = filePath;
                ImageSource = "Resources/wpf_attachment.png";
            }
        }
    }
}
