/*
 * Wraps the shell's SHGetFileInfo to get a file type's display name and icon. GetDisplayName asks
 * for the type name of the given path. GetFileIcon uses the file-attributes flag to ask for the
 * icon of a normal file with that name, optionally with the link overlay, and returns a managed
 * copy.
 */
using log4net;

using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;

using static braraVio.Preview.FileOperations.Shell32;
using static braraVio.Preview.FileOperations.User32;

namespace braraVio.Preview.FileOperations
{
    public static class FileInfoProvider
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public enum IconSize
        {
            Large = 0,
            Small = 1
        }

        public static String GetDisplayName(String file)
        {
            var shfi = new SHFILEINFO();
            const uint SHGFI_TYPENAME = 0x000000400;
            uint flags = SHGFI_TYPENAME;

            SHGetFileInfo(file, 0, ref shfi, (UInt32)Marshal.SizeOf(shfi), flags);
            var typeName = Convert.ToString(shfi.szTypeName.Trim());
            // A blank type name becomes the fixed text "Unbekannt".
            typeName = String.IsNullOrWhiteSpace(typeName) ? "Unbekannt":typeName;

            if (_log.IsInfoEnabled)
            {
                _log.InfoFormat("Displayname: \"{0}\"", typeName);
            }
            return typeName;
        }

        public static Icon GetFileIcon(String name, IconSize size, bool linkOverlay)
        {
            SHFILEINFO shfi = new SHFILEINFO();
            uint flags = SHGFI_ICON | SHGFI_USEFILEATTRIBUTES;

            if (linkOverlay)
            { 
                flags += SHGFI_LINKOVERLAY;
            }
            flags = IconSize.Small == size ? (flags += SHGFI_SMALLICON) : flags += SHGFI_LARGEICON;

            SHGetFileInfo(name, FILE_ATTRIBUTE_NORMAL, ref shfi, (UInt32)Marshal.SizeOf(shfi), flags);

            // The icon is cloned so the returned object keeps its own copy after DestroyIcon frees
            // the shell's handle.
            var icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone();

            User32.DestroyIcon(shfi.hIcon);

            return icon;
        }
    }
}
