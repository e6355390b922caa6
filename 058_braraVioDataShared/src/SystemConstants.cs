/*
 * Builds the product's data folder paths under the machine-wide, local-user and roaming-user
 * application data folders from Environment.GetFolderPath. Each property computes its path on
 * every read and does not create any directory.
 */
using System;
using System.IO;

namespace braraVio.Data.Shared
{
    public class SystemConstants
    {
        public const string BraraVioDataFolder = "braraVio Software";

        public static string ApplicationScopeDataFolder
        {
            get
            {
                return Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                        BraraVioDataFolder);
            }
        }

        public static string LocalUserScopeDataFolder
        {
            get
            {
                return Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                        BraraVioDataFolder);
            }
        }

        public static string RoamingUserScopeDataFolder
        {
            get
            {
                return Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                        BraraVioDataFolder);
            }
        }

        public static string OdbxDefaultFolder
        {
            get
            {
                // This is the "Data" subfolder of the machine-wide product folder, for example
                // C:\ProgramData\braraVio Software\Data on a typical Windows machine.
                return Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                        BraraVioDataFolder, "Data");
            }
        }
    }
}
