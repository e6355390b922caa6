/*
 * Delegate for an Outlook item's Send event; Cancel is passed by reference so the handler can
 * write a value back.
 */
namespace Microsoft.Office.Interop.Outlook
{
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;

    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.ItemEvents_10_SendEventHandler")]
    public delegate void ItemEvents_10_SendEventHandler([Out][In] ref bool Cancel);
}
