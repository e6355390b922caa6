// braraVio.Interop.Extensions: helpers on the OrgDb interop types that the DMS scan add-ons (033,
// 034) call: where a document field keeps a file, and storing a file in a document field.
using System.IO;
using braraVio.Interop.DbServer;

namespace braraVio.Interop.Extensions
{
    /// <summary>
    /// Where a document field keeps a file: the field's default, packed into the database, or as a
    /// file in the database's document folder that the field links to.
    /// </summary>
    public enum SaveLocations
    {
        Default = 0,
        InDbServer = 1,
        InDocumentDir = 2,
        // The spellings that callers across the repo use for these values.
        OSLDatabaseAndFile = InDbServer,
        OSLFileStored = InDocumentDir
    }

    public static class DocumentFieldExtensions
    {
        /// <summary>
        /// Puts the file into the document field of the table's current record; the caller writes
        /// the record. In the document folder (beside the database file, "Documents") the file is
        /// copied first, so the field's link outlives the caller's temporary file.
        /// </summary>
        public static void SetDocument(this Field field, string fileName, SaveLocations location)
        {
            Database database = field.Parent.Parent.Parent.Parent;
            if (location == SaveLocations.InDocumentDir)
            {
                string folder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(database.FileName)), "Documents");
                Directory.CreateDirectory(folder);
                string stored = Path.Combine(folder, Path.GetFileName(fileName));
                File.Copy(fileName, stored, true);
                field.Value = database.Documents.CreateLink(stored);
            }
            else
            {
                field.Value = database.Documents.CreateDocumentFromTemplate(fileName);
            }
        }

        /// <summary>
        /// Puts the content into the document field as a file of this name (the ePost filing, 077,
        /// stores a mail so).
        /// </summary>
        public static void SetDocument(this Field field, string fileName, byte[] bytes)
        {
            string folder = Path.Combine(Path.GetTempPath(), System.Guid.NewGuid().ToString("N"));
            string file = Path.Combine(folder, Path.GetFileName(fileName));
            Directory.CreateDirectory(folder);
            File.WriteAllBytes(file, bytes);
            try
            {
                field.SetDocument(file, SaveLocations.Default);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
