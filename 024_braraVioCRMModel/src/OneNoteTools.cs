namespace braraVio.CRM.Model
{
    using System;
    using Microsoft.Win32;

    public static class OneNoteTools
    {
        /// <summary>
        /// Maps the installed OneNote to the XML schema name to use. Versions 16.0 and 15.0 both
        /// map to "2013", 14.0 maps to "2010".
        /// </summary>
        public static string GetOfficeVersionForOneNoteXml()
        {
            // The OneNote XML API is implemented in version 2013 and version 2010:
            // OneNote Interop Schema for Office XP/2003
            //      http://www.microsoft.com/en-us/download/confirmation.aspx?id=10777
            // OneNote Interop Schema for Office 2007
            //      http://www.microsoft.com/en-us/download/confirmation.aspx?id=10808
            // OneNote Interop Schema for Office 2010
            //      http://www.microsoft.com/en-us/download/confirmation.aspx?id=18109
            // OneNote Interop Schema for Office 2013
            //      http://www.microsoft.com/en-us/download/confirmation.aspx?id=35450
            //
            // Missing file version in Registry:
            // Office 2007: 12.0
            // Office XP: 10.0
            // Office 2003 (??): 11.0
            RegistryKey localMachineRegistryRootKey;
            // On 64-bit Windows only the 32-bit view under Wow6432Node is read, so a 64-bit Office
            // registered only in the native view is not detected.
            if (Environment.Is64BitOperatingSystem)
            {
                localMachineRegistryRootKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Wow6432Node\Microsoft\Office");
            }
            else
            {
                localMachineRegistryRootKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office");
            }
            // An empty string means no Office key was found at all.
            if (localMachineRegistryRootKey == null)
            {
                return string.Empty;
            }

            if (localMachineRegistryRootKey.OpenSubKey(@"16.0\OneNote") != null)
            {
                // The OneNote XML API is implemented in version 2013 only.
                return "2013";
            }
            if (localMachineRegistryRootKey.OpenSubKey(@"15.0\OneNote") != null)
            {
                // The OneNote XML API is implemented in version 2013 only.
                return "2013";
            }
            if (localMachineRegistryRootKey.OpenSubKey(@"14.0\OneNote") != null)
            {
                // The OneNote XML API is implemented in versions 2013 and 2010.
                return "2010";
            }
            // When no known OneNote key exists, this falls back to "2013" rather than an empty
            // string.
            return "2013";
        }

        /// <summary>
        /// Returns the newest detected OneNote version name, or an empty string when none of 14.0
        /// to 16.0 is registered.
        /// </summary>
        public static string GetOfficeVersion()
        {
            // Microsoft Office | Folder
            // 2007 -> \SOFTWARE\Microsoft\Office\12.0
            // 2010 -> \SOFTWARE\Microsoft\Office\14.0
            // 2013 -> \SOFTWARE\Microsoft\Office\15.0
            // 2016 -> \SOFTWARE\Microsoft\Office\16.0
            RegistryKey localMachineRegistryRootKey;
            if (Environment.Is64BitOperatingSystem)
            {
                localMachineRegistryRootKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Wow6432Node\Microsoft\Office");
            }
            else
            {
                localMachineRegistryRootKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office");
            }
            if (localMachineRegistryRootKey == null)
            {
                return string.Empty;
            }

            // The checks run from newest to oldest, so the highest installed version wins.
            if (localMachineRegistryRootKey.OpenSubKey(@"16.0\OneNote") != null)
            {
                return "2016";
            }
            if (localMachineRegistryRootKey.OpenSubKey(@"15.0\OneNote") != null)
            {
                return "2013";
            }
            if (localMachineRegistryRootKey.OpenSubKey(@"14.0\OneNote") != null)
            {
                return "2010";
            }
            return string.Empty;
        }
    }
}
