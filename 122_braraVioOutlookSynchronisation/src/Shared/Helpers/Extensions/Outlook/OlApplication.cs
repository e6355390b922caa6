/*
 * Resolves the Outlook folder that synchronised items are read from or written to.
 * GetOutlookFolder turns a configured path into an account part and an optional folder part, and
 * passes the account part to GetOlDefaultFolder, which finds the default folder of the requested
 * kind in the MAPI namespace. It then descends to a named subfolder through GetOlTargetFolder
 * where one applies. SetUserDefinedProperties is called on the chosen folder before it is
 * returned.
 */
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using System;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    public static class OlApplication
    {
        public static Outlook.Folder GetOlDefaultFolder(this Outlook.Application application, Outlook.OlDefaultFolders olFolder, string accountName)
        {
            var nameSpace = application.GetNamespace("MAPI");
            Outlook.Folder folder = null;

            // A null or empty account name takes the profile's default folder; any other name must
            // match an account or the call throws.
            if (!string.IsNullOrEmpty(accountName))
            {
                foreach (Outlook.Account account in nameSpace.Accounts)
                {
                    bool IsExchangeAccount()
                    {
                        return account.AccountType.Equals(Outlook.OlAccountType.olExchange);
                    }

                    // An account is used only when its display name matches case-insensitively and
                    // it is an Exchange account; the first such account wins.
                    if (!account.DisplayName.Equals(accountName, StringComparison.OrdinalIgnoreCase) || !IsExchangeAccount())
                        continue;

                    folder = (Outlook.Folder)account.DeliveryStore.GetDefaultFolder(olFolder);
                    break;
                }

                // Folder is still null here when no account matched, so a missing or non-Exchange
                // account raises an ArgumentException rather than returning null.
                if (folder == null)
                {
                    string message = $"Das Konto \"{accountName}\" fehlt im Outlook Store-Objekte im aktuellen Profil!\r\n" +
                    $"Überprüfen Sie die Einstellungen in den privaten Eigenschaften des Benutzers: {"OSOLS_ContactPath"} oder {"OSOLS_AppointmentPath"}.";

                    throw new ArgumentException(message, nameof(accountName));
                }
            }
            else
            {
                folder = (Outlook.Folder)nameSpace.GetDefaultFolder(olFolder);
            }

            return folder;
        }

        public static Outlook.Folder GetOutlookFolder(this Outlook.Application application, Outlook.OlDefaultFolders olFolder, string path)
        {
            Outlook.Folder folder;

            // The two-part form needs both a backslash and an at sign: the part before the first
            // backslash is the account name and the part after it names the subfolder, while any
            // further segments are ignored.
            if (!string.IsNullOrEmpty(path) && path.Contains('\\'.ToString()) && path.Contains('@'.ToString()))
            {
                string[] foldersArr = path.Split('\\');

                var folderWithEmail = application.GetOlDefaultFolder(olFolder, foldersArr[0]);
                folder = folderWithEmail.GetOlTargetFolder(olFolder, foldersArr[1]);
            }
            else
            {
                // Any other path, the empty one included, is taken whole as the account name, so
                // an empty path gives the profile's default folder.
                var olDefaultFolder = application.GetOlDefaultFolder(olFolder, path);

                switch (olFolder)
                {
                    case Outlook.OlDefaultFolders.olFolderContacts:
                        // Without an explicit path, contacts go into a "braraVio" subfolder, while
                        // calendars use the default folder itself.
                        folder = olDefaultFolder.GetOlTargetFolder(olFolder, "braraVio");
                        break;
                    case Outlook.OlDefaultFolders.olFolderCalendar:
                        folder = olDefaultFolder;
                        break;
                    default:
                        // Only contacts and calendars are accepted on this branch; the two-part
                        // path above is not limited this way.
                        throw new ArgumentOutOfRangeException(nameof(olFolder), olFolder, null);
                }
            }

            folder.SetUserDefinedProperties();

            return folder;
        }
    }
}
