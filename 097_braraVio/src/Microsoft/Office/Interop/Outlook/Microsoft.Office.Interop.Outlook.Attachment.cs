/*
 * Declares the part of Outlook's COM Attachment interface used here: only PropertyAccessor, which
 * MailBuilder uses to set a MAPI property on embedded images.
 */
namespace Microsoft.Office.Interop.Outlook
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeIdentifier]
    [Guid("00063007-0000-0000-C000-000000000046")]
    [ComImport]
    public interface Attachment
    {
        [DispId(0xfafd)]
        PropertyAccessor PropertyAccessor { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xfafd)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
