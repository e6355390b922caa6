/*
 * Outlook folder helpers for synchronisation: locating or creating the target folder for contacts
 * or appointments, and making sure a folder carries the orgID and orgTable text properties.
 */
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using Microsoft.Office.Interop.Outlook;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook
{
    public static class OlFolder
    {

        /// <summary>
        /// Returns the folder itself when its name matches. Otherwise it returns the first direct
        /// subfolder with that name, compared case-insensitively, and creates one of the given
        /// default item type when none exists; deeper levels are not searched.
        /// </summary>
        public static Folder GetOlTargetFolder(this Folder folder, OlDefaultFolders olDefaultFolder, string folderName)
        {
            if (string.IsNullOrEmpty(folderName))
            {
                // The message points to the two settings the folder name is read from.
                string message = ResourcesDecoder.MissingFolderName + string.Format(ResourcesDecoder.CheckProperties, "OSOLS_ContactPath", "OSOLS_AppointmentPath");
                throw new global::System.ArgumentNullException(nameof(folderName), message);
            }

            if (folder.Name.Equals(folderName, global::System.StringComparison.OrdinalIgnoreCase))
            {
                return folder;
            }

            Folders subFolders = folder.Folders;

            MAPIFolder targetFolder = subFolders.Cast<Folder>().FirstOrDefault(folderItem => folderItem.Name.Equals(folderName, global::System.StringComparison.OrdinalIgnoreCase));
            return (Folder)(targetFolder ?? subFolders.Add(folderName, olDefaultFolder));
        }

        /// <summary>
        /// Adds each property only when Find does not return it, so repeated calls leave a single
        /// orgID and a single orgTable.
        /// </summary>
        public static void SetUserDefinedProperties(this Folder folder)
        {
            if (folder.UserDefinedProperties.Find("orgID") is null)
            {
                folder.UserDefinedProperties.Add("orgID", OlUserPropertyType.olText);
            }

            if (folder.UserDefinedProperties.Find("orgTable") is null)
            {
                folder.UserDefinedProperties.Add("orgTable", OlUserPropertyType.olText);
            }
        }
    }
}
