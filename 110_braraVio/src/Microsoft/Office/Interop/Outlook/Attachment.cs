/*
 * Embedded COM interop view of an Outlook attachment that exposes only its property accessor,
 * which is used to set an embedded image's content ID.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    [ComImport]
    [Guid("00063007-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface Attachment
    {
        [DispId(64253)]
        PropertyAccessor PropertyAccessor
        {
            [DispId(64253)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
