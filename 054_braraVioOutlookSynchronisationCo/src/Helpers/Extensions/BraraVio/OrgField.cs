/*
 * Stores a file as a document in a braraVio field, either embedded in the database or as a link to
 * a copy in the table's external document location. Every SetDocument overload funnels into the
 * form taking a file name and a location. Byte arrays pass through a temporary file, and streams
 * are read into a byte array first. The Default location is resolved from the owning table's
 * setting.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Validation;
using braraVio.Outlook.Synchronisation.Common.Utilities.IO;
using System.IO;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgField
    {
        public static void SetDocument(this Field field, string fileName)
        {
            field.SetDocument(fileName, SaveLocations.Default);
        }
        public static void SetDocument(this Field field, string fileName, SaveLocations location)
        {
            // Two Parent steps up from the field reach its table, whose save location setting
            // replaces Default.
            Table table = field.Parent.Parent;
            if (location == SaveLocations.Default)
            {
                location = table.GetDocumentSaveLocation();
            }

            // A location that is neither Internal nor External after resolution leaves the field
            // unchanged.
            switch (location)
            {
                case SaveLocations.Internal:
                    field.SetDocumentAsInternal(fileName);
                    break;
                case SaveLocations.External:
                    field.SetDocumentAsExternal(fileName);
                    break;
            }
        }

        public static void SetDocument(this Field field, string fileName, byte[] bytes)
        {
            field.SetDocument(fileName, bytes, SaveLocations.Default);
        }
        public static void SetDocument(this Field field, string fileName, byte[] bytes, SaveLocations location)
        {
            // The temporary file exists only inside this using block, so the document is stored
            // before the file is disposed.
            using (TemporaryFileUtils tmp = new TemporaryFileUtils(fileName, bytes))
            {
                field.SetDocument(tmp.Info.FullName, location);
            }
        }

        public static void SetDocument(this Field field, string fileName, Stream stream)
        {
            field.SetDocument(fileName, stream, SaveLocations.Default);
        }
        public static void SetDocument(this Field field, string fileName, Stream stream, SaveLocations location)
        {
            // Requests BaseStream.Length bytes from the current position, so the stream must
            // report a Length; disposing the BinaryReader also closes the caller's stream.
            using (BinaryReader b = new BinaryReader(stream))
            {
                byte[] bytes = b.ReadBytes((int)b.BaseStream.Length);
                field.SetDocument(fileName, bytes, location);
            }
        }

        private static void SetDocumentAsExternal(this Field field, string fileName)
        {
            try
            {
                FileInfo fileInfo = new FileInfo(fileName);

                Table table = field.Parent.Parent;
                Database database = field.Parent.Parent.Parent.Parent;

                // The target is the table's external document path plus the source file's
                // extension. CopyAndRenameIfNecessary returns the name actually used, and that is
                // the name linked.
                string targetFullName = $"{table.GetExternalDocumentFullnameWithoutExtension()}{fileInfo.Extension}";
                targetFullName = FileUtils.CopyAndRenameIfNecessary(fileName, targetFullName);
                Verifiers.VerifyFileExistence(targetFullName);
                Document doc = database.Documents.CreateLink(targetFullName);
                field.Value = doc;
            }
            catch (global::System.Exception)
            {

                throw;
            }

        }

        private static void SetDocumentAsInternal(this Field field, string fileName)
        {
            try
            {
                Table table = field.Parent.Parent;
                Database database = field.Parent.Parent.Parent.Parent;
                // The file is checked before CreateDocumentFromTemplate stores its content in the
                // database.
                Verifiers.VerifyFileExistence(fileName);
                Document doc = database.Documents.CreateDocumentFromTemplate(fileName);
                field.Value = doc;
            }
            catch (global::System.Runtime.InteropServices.COMException e)
            {
                throw e;
            }
        }
    }
}
