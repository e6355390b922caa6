using System.Runtime.InteropServices;

namespace braraVio.Common.Interop
{
    /// <summary>
    /// Releases the COM objects that the interop callers hold.
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// Releases the runtime callable wrapper when the object is a COM object: all its references
        /// when <paramref name="forceRelease"/> is set, else one. A managed object (such as the OrgDb
        /// stand-in's) is left alone.
        /// </summary>
        public static void ReleaseIfComObject(this object self, bool forceRelease = false)
        {
            if (self == null || !Marshal.IsComObject(self)) return;
            if (forceRelease) Marshal.FinalReleaseComObject(self);
            else Marshal.ReleaseComObject(self);
        }
    }
}
