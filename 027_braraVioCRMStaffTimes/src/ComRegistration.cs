using System;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace braraVio.CRM {

    /// <summary>
    /// RegAsm hooks of the CRM's ActiveX controls (027 StaffTimes, 108 Dashboard, which compiles this
    /// file too): beside RegAsm's COM entries, the keys that make a class an ActiveX control for its
    /// hosts (Control, MiscStatus, TypeLib, Version) under HKEY_CLASSES_ROOT\CLSID\{guid}.
    /// </summary>
    internal static class ComRegistration {

        public static void RegisterControl(Type t) {
            using (RegistryKey classKey = Registry.ClassesRoot.CreateSubKey(@"CLSID\" + t.GUID.ToString("B"))) {
                classKey.CreateSubKey("Control").Close();
                using (RegistryKey miscStatus = classKey.CreateSubKey("MiscStatus")) {
                    // OLEMISC_RECOMPOSEONRESIZE | CANTLINKINSIDE | INSIDEOUT | ACTIVATEWHENVISIBLE | SETCLIENTSITEFIRST
                    miscStatus.SetValue("", "131457");
                }
                using (RegistryKey typeLib = classKey.CreateSubKey("TypeLib")) {
                    typeLib.SetValue("", Marshal.GetTypeLibGuidForAssembly(t.Assembly).ToString("B"));
                }
                using (RegistryKey version = classKey.CreateSubKey("Version")) {
                    Version v = t.Assembly.GetName().Version;
                    version.SetValue("", v.Major + "." + v.Minor);
                }
            }
        }

        public static void UnregisterControl(Type t) {
            using (RegistryKey classKey = Registry.ClassesRoot.OpenSubKey(@"CLSID\" + t.GUID.ToString("B"), true)) {
                if (classKey == null) {
                    return;
                }
                foreach (string name in new[] { "Control", "MiscStatus", "TypeLib", "Version" }) {
                    classKey.DeleteSubKeyTree(name, false);
                }
            }
        }
    }
}
