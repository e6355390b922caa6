using System.Runtime.InteropServices;

using braraVio.Common.Interop.Utilities;

namespace braraVio.Core.Interop.IO
{
  public class ComUtilities
  {
    /// <summary>
    /// Opens an existing root storage object of a compound file document.
    /// </summary>
    /// <param name="pwcsName">The name of the compound file document to be opened</param>
    /// <param name="pstgPriority">
    /// Reserved parameter that must be NULL. If it is non-NULL, STG_E_INVALIDPARAMETER is
    /// returned. Transactioned and differential files are not currently supported.
    /// </param>
    /// <param name="grfMode">
    /// Specifies access modes for the object (read or read-write), sharing permissions (share-
    /// deny-read, share-deny-write, or share-exclusive), and sharing options (transacted or
    /// direct), and whether to delete the contents of an existing object. Values are taken from
    /// the STGM enumeration.
    /// </param>
    /// <param name="snbExclude">
    /// Points to a block of memory containing the names of any storages and streams to be excluded
    /// during opening. If this parameter is NULL, there are no excluded elements.
    /// </param>
    /// <param name="reserved"></param>
    [DllImport("ole32.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
    public static extern NativeMethods.IStorage StgOpenStorage(
        string pwcsName,
        NativeMethods.IStorage pstgPriority,
        NativeMethods.STGM grfMode,
        System.IntPtr /*SNB*/ snbExclude,
        int reserved);

  }
}
