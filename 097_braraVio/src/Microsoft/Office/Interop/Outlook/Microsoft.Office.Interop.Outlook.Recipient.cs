/*
 * Declares Outlook's Recipient with only Resolve, whose bool result tells whether the name could
 * be matched; MailBuilder ignores that result.
 */
namespace Microsoft.Office.Interop.Outlook
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeIdentifier]
    [Guid("00063045-0000-0000-C000-000000000046")]
    [ComImport]
    public interface Recipient
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x71)]
        bool Resolve();
    }
}
