/*
 * Declares Outlook's Recipients collection with only Add, which takes a name or address string and
 * returns the new Recipient, so AddMailRecipients can resolve it in the same expression.
 */
namespace Microsoft.Office.Interop.Outlook
{
    using System;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [DefaultMember("Item"), TypeIdentifier, Guid("0006303B-0000-0000-C000-000000000046")]
    [ComImport]
    public interface Recipients : IEnumerable
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6f)]
        Recipient Add([In, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
