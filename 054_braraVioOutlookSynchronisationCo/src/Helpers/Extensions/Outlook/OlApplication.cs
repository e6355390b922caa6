/*
 * Locates the Outlook folder used for synchronisation, either in the profile's default store or in
 * the delivery store of a named Exchange account. GetOutlookFolder reads an optional account and
 * subfolder from the path, gets the root folder through GetOlDefaultFolder, descends with
 * GetOlTargetFolder where needed, and applies SetUserDefinedProperties before returning. Unknown
 * or non-Exchange accounts and unsupported folder types throw instead of yielding null.
 */
using System;
using Microsoft.Office.Interop.Outlook;
using Application = Microsoft.Office.Interop.Outlook.Application;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook
{
    public static class OlApplication
    {
        #region Methods

        public static Folder GetOlDefaultFolder(this Application application, OlDefaultFolders olFolder, string accountName)
        {
            var nameSpace = application.GetNamespace("MAPI");

            Folder folder = null;

            if (!string.IsNullOrEmpty(accountName))
            {
                foreach (Account account in nameSpace.Accounts)
                {
                    // Names are matched case-insensitively. The first matching Exchange account
                    // wins; a matching account of any other type is skipped, so it also ends in
                    // the exception below.
                    if (!account.DisplayName.Equals(accountName, StringComparison.OrdinalIgnoreCase)) continue;

                    if (account.AccountType.Equals(OlAccountType.olExchange))
                    {
                        folder = (Folder)account.DeliveryStore.GetDefaultFolder(olFolder);
                        break;
                    }
                }

                if (folder == null)
                {
                    throw new ArgumentException(string.Format(ResourcesDecoder.MissingAccount,accountName) + string.Format(ResourcesDecoder.CheckProperties,"OSOLS_ContactPath","OSOLS_AppointmentPath"), nameof(accountName));
                }
            }
            else
            {
                folder = (Folder)nameSpace.GetDefaultFolder(olFolder);
            }

            return folder;            
        }

        public static Folder GetOutlookFolder(this Application application, OlDefaultFolders olFolder, string path)
        {
            Folder folder;
            // The path is read as an account plus a folder name only when it contains both a
            // backslash and an '@'. The account is the part before the first backslash and the
            // folder is the part after it; any later segments are ignored. Any other non-empty
            // path is passed whole as an account name.
            if (!string.IsNullOrEmpty(path)  && path.Contains("\\") && path.Contains("@"))
            {
                var names = path.Split('\\');
                folder = application.GetOlDefaultFolder(olFolder, names[0]).GetOlTargetFolder(olFolder, names[1]);
            }
            else
            {
                var defaultFolder = application.GetOlDefaultFolder(olFolder, path);

                switch (olFolder)
                {
                    case OlDefaultFolders.olFolderCalendar:
                        folder = defaultFolder;
                        break;
                    case OlDefaultFolders.olFolderContacts:
                        // Contacts are always placed in a "braraVio" subfolder of the default
                        // contacts folder.
                        folder = defaultFolder.GetOlTargetFolder(olFolder, "braraVio");
                        break;
                    default:
                        throw new ArgumentOutOfRangeException(nameof(olFolder), olFolder, null);
                }
            }

            folder.SetUserDefinedProperties();
            return folder;
        }

        #endregion
    }
}
