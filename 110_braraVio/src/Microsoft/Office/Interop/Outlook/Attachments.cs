/*
 * Embedded COM interop view of an Outlook attachments collection, enumerable and indexed through
 * its default member, exposing only Add.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    [ComImport]
    [DefaultMember("Item")]
    [Guid("0006303C-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface Attachments : IEnumerable
    {
        /// <summary>
        /// Source carries a file path here; Type, Position and DisplayName are optional variants
        /// that callers may pass or leave out.
        /// </summary>
        [DispId(101)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Attachment Add(
            [MarshalAs(UnmanagedType.Struct), In] object Source,
            [MarshalAs(UnmanagedType.Struct), Optional, In] object Type,
            [MarshalAs(UnmanagedType.Struct), Optional, In] object Position,
            [MarshalAs(UnmanagedType.Struct), Optional, In] object DisplayName);
    }
}
