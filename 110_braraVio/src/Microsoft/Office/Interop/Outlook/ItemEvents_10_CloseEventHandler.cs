/*
 * Delegate shape for an Outlook item Close event; handlers receive Cancel by reference and may
 * change it.
 */
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.ItemEvents_10_CloseEventHandler")]
    public delegate void ItemEvents_10_CloseEventHandler([In] [Out] ref bool Cancel);
}
