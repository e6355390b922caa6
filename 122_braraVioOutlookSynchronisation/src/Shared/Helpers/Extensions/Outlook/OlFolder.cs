using System.Linq;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    /// <summary>
    ///  A class of extension methods that extend <see cref="Microsoft.Office.Interop.Outlook.Folder"/>.
    /// </summary>
    public static class OlFolder
    {
        /// <summary>
        /// Returns the target folder reference for saving corresponding outlook items.
        /// </summary>
        /// <param name="folder">An instance of on object that must implement <see cref="Microsoft.Office.Interop.Outlook.Folder"/>.</param>
        /// <param name="olDefaultFolder">The default folder to save corresponding outlook items.</param>
        /// <param name="folderName">The user defined name of the target folder.</param>
        /// <returns>The outlook target folder if folderName is not empty.</returns>
        public static Microsoft.Office.Interop.Outlook.Folder GetOlTargetFolder
            (
                this Microsoft.Office.Interop.Outlook.Folder folder,
                Microsoft.Office.Interop.Outlook.OlDefaultFolders olDefaultFolder,
                string folderName
            )
        {
            // An empty name would make the lookup below match nothing and create a nameless
            // subfolder, so it is refused before any interop call.
            if (string.IsNullOrEmpty(folderName))
            {
                string exMessage = $"Der Ordnername ist nicht definiert.\r\n" +
                                   $"Überprüfen Sie die Einstellungen in den privaten Eigenschaften des Benutzers: " +
                                   $"{Constants.Syncing.SyncingUserPropertyName.OsOlsContactPath} oder " +
                                   $"{Constants.Syncing.SyncingUserPropertyName.OsOlsAppointmentPath}.";
                throw new global::System.ArgumentNullException(nameof(folderName), exMessage);
            }

            // The folder itself counts as the target when its name matches, case-insensitively, so
            // passing the already configured folder returns it unchanged.
            if (folder.Name.Equals(folderName, global::System.StringComparison.OrdinalIgnoreCase))
            {
                return folder;
            }

            // Only direct subfolders are searched; a folder of that name nested deeper is not
            // found and a new one is created here instead.
            Microsoft.Office.Interop.Outlook.Folders subFolders = folder.Folders;
            // The cast assumes every subfolder is a Folder; an item that is not would throw during
            // enumeration.
            Microsoft.Office.Interop.Outlook.Folder seekedFolder = subFolders.Cast<Microsoft.Office.Interop.Outlook.Folder>()
                                                                             .FirstOrDefault(folderItem => 
                                                                             folderItem.Name.Equals(folderName, global::System.StringComparison.OrdinalIgnoreCase));

            // If no subfolder matches, one is created with the given default folder type, so
            // calling this twice with the same name yields the same folder, not a duplicate.
            Microsoft.Office.Interop.Outlook.MAPIFolder newFolder = seekedFolder ?? subFolders.Add(folderName, olDefaultFolder);
            return (Microsoft.Office.Interop.Outlook.Folder)newFolder;
        }

        /// <summary>
        /// Sets the user defined names of a folder for synchronization.
        /// </summary>
        /// <param name="folder">An instance of on object that must implement <see cref="Microsoft.Office.Interop.Outlook.Folder"/>.</param>
        /// <remarks>
        /// Whereby this method is not thread safe, it shouldn't be called parallel.
        /// </remarks>
        public static void SetUserDefinedProperties(this Microsoft.Office.Interop.Outlook.Folder folder)
        {
            // Find returns null when the property is absent; checking first keeps repeated calls
            // from adding the same property again.
            if (folder.UserDefinedProperties.Find(Constants.Syncing.SyncingUserPropertyName.OrgId) == null)
            {
                folder.UserDefinedProperties.Add(
                    Constants.Syncing.SyncingUserPropertyName.OrgId,
                    Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText, global::System.Type.Missing, global::System.Type.Missing);
            }
            // The same check is repeated for the table property so each of the two properties is
            // added independently of the other.
            if (folder.UserDefinedProperties.Find(Constants.Syncing.SyncingUserPropertyName.OrgTable) == null)
            {
                folder.UserDefinedProperties.Add(
                    Constants.Syncing.SyncingUserPropertyName.OrgTable,
                    Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText, global::System.Type.Missing, global::System.Type.Missing);
            }
        }
    }
}
